' Stands in for the maker's socket daemon ClickSocketDaemon.exe: runs under its own process name (OwnName.vb) until it is
' ended and, every minute, writes its file version and the time as its ping to ClickSocketDaemon.txt beside it
' ("Version=<file version>", "Ping=yyyy-MM-dd HH:mm:ss"), the file that galvaVo's SettingsText reads.
Module ClickSocketDaemon
    Sub Main(args As String())
        If Not RunsAs("ClickSocketDaemon") Then Return
        LogCall("Main", args)
        Dim exe = GetType(ClickSocketDaemon).Assembly.Location
        Dim version = FileVersionInfo.GetVersionInfo(exe).FileVersion
        Dim file = Path.Combine(Path.GetDirectoryName(exe), "ClickSocketDaemon.txt")
        Do
            IO.File.WriteAllLines(file, {"Version=" & version, "Ping=" & Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)})
            Threading.Thread.Sleep(60000)
        Loop
    End Sub
End Module
