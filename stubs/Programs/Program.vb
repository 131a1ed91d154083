' Stands in for the maker's programs that galvaVo starts: pelnodexUpdate.exe (C1, C3, HpTest), cspBackup.exe ("1 1", "1 2", "B", ""),
' pelnodexKHealth.exe (d), pelnodexMediHome.exe and cspEmergency.exe. Each logs its arguments to the stand-ins' log and exits.
Module Program
    Sub Main(args As String())
        LogCall("Main", args)
    End Sub
End Module
