' Keeps the daemon executable beside the application running only on the computer named in
' BaseListData, launching it elevated and killing instances by process name. Load decides:
' elsewhere it kills every instance; on a version mismatch it starts a fresh copy and kills the
' older ones; otherwise it restarts a stale daemon or starts a missing one. Risky calls go through
' Catcher, which logs exceptions instead of throwing.
Imports System.IO
Imports pelnodexModCommon
Imports ConvenientLib.Common.Utils

Public Class ClickSocketDaemonService
    Private Const PROCESS_NAME = "ClickSocketDaemon"
    Private Const FILE_NAME = "ClickSocketDaemon.exe"
    Private ReadOnly FILE_PATH As String

    Public Sub New()
        FILE_PATH = Path.Combine(Application.StartupPath, FILE_NAME)
    End Sub

    ''' <summary>
    ''' On an exception it logs and falls through, so callers get the default of T: 0 for a process
    ''' id, False for ExistNewVersion.
    ''' </summary>
    Private Function Catcher(Of T)(callback As Func(Of T)) As T
        Try
            Return callback()
        Catch ex As Exception
            LogUtils.Save(ex.ToString())
        End Try
    End Function

    Private Function StartDaemon() As Integer
        Dim daemonProcess = New Process()
        daemonProcess.StartInfo.FileName = FILE_PATH
        ' The runas verb asks Windows to launch the daemon elevated, which only takes effect
        ' because UseShellExecute is True.
        daemonProcess.StartInfo.Verb = "runas"
        daemonProcess.StartInfo.UseShellExecute = True

        daemonProcess.Start()
        Return daemonProcess.Id
    End Function

    Private Function StartDaemonWithCatch() As Integer
        Return Catcher(Function() StartDaemon())
    End Function

    Private Sub KillDaemonWithCatch(targetProcess As Process)
        Catcher(Function()
                    targetProcess.Kill()
                    Return Nothing
                End Function)
    End Sub

    'daemonId와 같지않는 모든 demon들을 제거
    Private Sub KillDaemons(processes As Process(), Optional processId As Integer = 0)
        ' With the default processId of 0, no real process matches, so every instance in the array
        ' is killed.
        For Each daemon In processes.Where(Function(x) x.Id <> processId)
            KillDaemonWithCatch(daemon)
        Next
    End Sub

    Public Function ExistNewVersion() As Boolean
        Return Catcher(Function()
                           Dim versionInfo = FileVersionInfo.GetVersionInfo(FILE_PATH)

                           If versionInfo.FileVersion = SettingsText.SocketDaemonVersion Then
                               Return False
                           Else
                               Return True
                           End If
                       End Function)
    End Function

    Friend Sub Load()
        Dim isCherryComputer = My.Computer.Name.ToLower() = BaseListData.SocketDaemon.Computer.ToLower()
        Dim demons = Process.GetProcessesByName(PROCESS_NAME)

        If Not isCherryComputer Then
            KillDaemons(demons)
            Exit Sub
        End If

        If ExistNewVersion Then
            Dim processId = StartDaemonWithCatch()
            KillDaemons(demons, processId)
            Exit Sub
        End If

        If demons.Count > 0 Then
            Dim pingDate = SettingsText.SocketDaemonPingDate
            If pingDate = Nothing Then Exit Sub
            'date가 2분이상 경과햇다면
            If (Date.Now - pingDate).TotalMinutes >= 2 Then
                KillDaemons(demons)
                StartDaemonWithCatch()
            End If
        Else
            StartDaemonWithCatch()
        End If
    End Sub

End Class
