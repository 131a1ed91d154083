' Stands in for the maker's programs that galvaVo starts and need not find running: pelnodexUpdate.exe (C1, C3, HpTest),
' pelnodexKHealth.exe (d) and cspEmergency.exe. Each logs its arguments to the stand-ins' log and exits.
Module Program
    Sub Main(args As String())
        LogCall("Main", args)
    End Sub
End Module
