Imports System.Globalization
Imports System.IO

''' <summary>
''' What the socket daemon (ClickSocketDaemon.exe) last wrote about itself, read from ClickSocketDaemon.txt beside the
''' program: a line "Version=&lt;its file version&gt;" and a line "Ping=yyyy-MM-dd HH:mm:ss" that it renews every minute.
''' "" and Nothing while the file or the line is missing.
''' </summary>
Public Class SettingsText

    Private Shared Function Value(key As String) As String
        Dim file = Path.Combine(Application.StartupPath, "ClickSocketDaemon.txt")
        If Not IO.File.Exists(file) Then Return ""
        For Each line In IO.File.ReadAllLines(file)
            If line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1).Trim()
        Next
        Return ""
    End Function

    Public Shared ReadOnly Property SocketDaemonVersion As String
        Get
            Return Value("Version")
        End Get
    End Property

    Public Shared ReadOnly Property SocketDaemonPingDate As Date
        Get
            Dim ping As Date
            Date.TryParseExact(Value("Ping"), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, ping)
            Return ping
        End Get
    End Property

End Class
