' Stands in for the maker's cspKicho.dll (drug master data update): logs the call.
Public Class clsKicho
    Public Sub drugAutoUpdate()
        LogCall("clsKicho.drugAutoUpdate")
    End Sub
End Class
