' Stands in for the maker's socket daemon ClickSocketDaemon.exe: runs until killed and, every minute, writes its file version
' and the time as its ping to ClickSocketDaemon.txt beside it ("Version=<file version>", "Ping=yyyy-MM-dd HH:mm:ss"),
' the file that galvaVo's SettingsText reads.
Module ClickSocketDaemon
    Sub Main(args As String())
        LogCall("Main", args)
        Dim exe = GetType(ClickSocketDaemon).Assembly.Location
        Dim version = FileVersionInfo.GetVersionInfo(exe).FileVersion
        Dim file = Path.Combine(Path.GetDirectoryName(exe), "ClickSocketDaemon.txt")
        ' Under Mono every copy's process name is mono-sgen, so galvaVo never finds a running copy by name and starts one on
        ' each check: a copy that finds a ping of its own version younger than 2 minutes (a live copy) leaves at once.
        Dim old = If(IO.File.Exists(file), IO.File.ReadAllLines(file), {})
        Dim ping As Date
        If old.Length = 2 AndAlso old(0) = "Version=" & version AndAlso Date.TryParseExact(old(1).Replace("Ping=", ""), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, ping) AndAlso (Now - ping).TotalMinutes < 2 Then
            LogCall("Main: another copy is running")
            Return
        End If
        Do
            IO.File.WriteAllLines(file, {"Version=" & version, "Ping=" & Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)})
            Threading.Thread.Sleep(60000)
        Loop
    End Sub
End Module
