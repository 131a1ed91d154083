' Stands in for the maker's backup program cspBackup.exe, which galvaVo starts with "1 1" / "1 2" (the backups of
' SuClient.ini [백업설정]) and with "B" or "" (the backup setup): runs under its own process name (OwnName.vb), logs its
' arguments to the stand-ins' log and stays a minute, as a backup or the setup window does, so galvaVo sees it running.
Module Program
    Sub Main(args As String())
        If Not RunsAs("cspBackup") Then Return
        LogCall("Main", args)
        Threading.Thread.Sleep(60000)
    End Sub
End Module
