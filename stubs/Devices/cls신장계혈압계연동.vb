' Stands in for the height/blood-pressure meter link of the maker's library (cls신장계혈압계연동): logs the call.
Namespace pelnodexModCommon
    Public Class cls신장계혈압계연동
        Public Shared Sub 신장계혈압계연동()
            LogCall("cls신장계혈압계연동.신장계혈압계연동")
        End Sub
    End Class
End Namespace
