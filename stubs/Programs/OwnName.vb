' Part of the stand-in programs that galvaVo must find running by name (Process.GetProcessesByName): ClickSocketDaemon.exe,
' cspBackup.exe and pelnodexMediHome.exe. Under Mono a managed program's process is the runtime, and Mono takes a process's
' name from the file /proc/<pid>/exe points at (mono-sgen); prctl(PR_SET_NAME) changes only the kernel's short name, which
' Mono does not read. So such a stand-in starts itself once more under a hard link of the runtime named after the program
' (in the temp folder) and leaves; that copy, which is not galvaVo's child, is then found under the program's name and
' can be ended with Kill.
Friend Module OwnName
    Private Declare Function readlink Lib "libc" (path As String, buf As Byte(), size As Long) As Long
    Private Declare Function link Lib "libc" (oldPath As String, newPath As String) As Integer

    ''' <summary>True when this process runs under the name; otherwise starts the copy under it and returns False.</summary>
    Friend Function RunsAs(name As String) As Boolean
        Dim buf(4095) As Byte
        Dim n As Long
        Try
            n = readlink("/proc/self/exe", buf, buf.Length)
        Catch ex As Exception
            Return True ' not Linux: the process has the program's name already
        End Try
        Dim runtime = Text.Encoding.UTF8.GetString(buf, 0, CInt(Math.Max(n, 0)))
        If n <= 0 OrElse Path.GetFileName(runtime) = name Then Return True
        Dim named = Path.Combine(Path.GetTempPath(), "galvaVo-stubs", name)
        Directory.CreateDirectory(Path.GetDirectoryName(named))
        If Not File.Exists(named) AndAlso link(runtime, named) <> 0 AndAlso Not File.Exists(named) Then File.Copy(runtime, named)
        Dim args = File.ReadAllText("/proc/self/cmdline").TrimEnd(ControlChars.NullChar).Split(ControlChars.NullChar).Skip(1)
        Process.Start(New ProcessStartInfo(named, String.Join(" ", args.Select(Function(a) """" & a.Replace("\", "\\").Replace("""", "\""") & """"))) With {.UseShellExecute = False})
        Return False
    End Function
End Module
