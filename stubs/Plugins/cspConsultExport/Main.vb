' Stands in for the maker's cspConsultExport.dll (consultation export): logs the call.
Public Class Main
    Public Sub Initialize()
        LogCall("Main.Initialize")
    End Sub
End Class
