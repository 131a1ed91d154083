Imports System.IO
Imports System.Threading.Tasks
Imports Microsoft.Win32
Imports MySql.Data.MySqlClient

Namespace pelnodexModCommon

    ''' <summary>An open connection of its own to the server of modCommon.myCon, on the database given.</summary>
    Public Class CsMaria
        Implements IDisposable

        Public ReadOnly Property Conn As MySqlConnection

        Public Sub New(dbName As String)
            ' myCon's connection string keeps its password only when it was built with Persist Security Info.
            Dim builder As New MySqlConnectionStringBuilder(modCommon.myCon.ConnectionString)
            If dbName <> "" Then builder.Database = dbName
            Conn = New MySqlConnection(builder.ConnectionString)
            Conn.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Conn?.Dispose()
        End Sub
    End Class

    Public Class CsFile
        Private ReadOnly _path As String

        Public Sub New(path As String)
            _path = path
        End Sub

        Public Sub Delete()
            If File.Exists(_path) Then File.Delete(_path)
        End Sub
    End Class

End Namespace

Namespace pelnodexModCommon.CsWindow

    Public Class FrameWork
        ''' <summary>
        ''' The installed .NET Framework versions, comma-separated, oldest first (from the registry's NDP
        ''' keys); where there are none (e.g. under Mono) the running runtime's version.
        ''' </summary>
        Public Shared Function GetVersionText(flag As Boolean) As String
            Dim list As New List(Of String)
            Try
                Using ndp = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP")
                    If ndp IsNot Nothing Then
                        For Each name In ndp.GetSubKeyNames().Where(Function(n) n.StartsWith("v"))
                            Using key = ndp.OpenSubKey(name), full = ndp.OpenSubKey(name & "\Full")
                                Dim v = If(full?.GetValue("Version"), key?.GetValue("Version"))
                                If v IsNot Nothing Then list.Add(v.ToString())
                            End Using
                        Next
                    End If
                End Using
            Catch
            End Try
            If list.Count = 0 Then list.Add(Environment.Version.ToString())
            Return String.Join(",", list)
        End Function
    End Class

End Namespace

Namespace pelnodexModCommon.Ref

    Public Class PelnodexLogs
        Public Shared Function LoggingErrorAsync(ex As Exception) As Task
            Return Task.Run(Sub() modCommon.ErrLog2(ex?.ToString(), False))
        End Function
    End Class

End Namespace
