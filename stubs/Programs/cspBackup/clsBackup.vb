' Stands in for the class clsBackup of the maker's backup program cspBackup.exe (loaded by DllReflection): logs the call.
Public Class clsBackup
    Public Sub BackupLogCpmSendCheck()
        LogCall("clsBackup.BackupLogCpmSendCheck")
    End Sub
End Class
