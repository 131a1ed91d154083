''' <summary>
''' Runs a countdown-then-update dialog through an IAutoUpdate view. The constructor registers
''' itself with the view and sets Sec to 1200 seconds. Once shown, DecreaseSecAsync lowers Sec by
''' one each second. When the loop ends and the view's notUpdate is False, it clears the hold count
''' and NextAutoUpdateDate in SettingManager, then calls Update. Update starts pelnodexUpdate.exe
''' with the "runas" verb and "C3" or "HpTest", kills pelnodexMain processes while ignoring kill
''' failures, and exits the current process. OnTenMinuteLater postpones instead: it sets the next
''' date 30 minutes ahead and increments the hold count.
''' </summary>
Public Class AutoUpdateController
    Private ReadOnly _view As IAutoUpdate
    Private _isUpdateCalled As Boolean
    Public Sub New(view As IAutoUpdate)
        Me._view = view
        Me._view.SetController(Me)
        Me.Initialize()
    End Sub

    Private Sub KillProcesses(ParamArray processNames() As String)
        For Each processName As String In processNames
            For Each prc As Process In Process.GetProcessesByName(processName)
                Try
                    prc.Kill()
                Catch
                End Try
            Next
        Next
    End Sub

    Private Sub Update(Optional HpTest As Boolean = False)
        Me._isUpdateCalled = True

        Dim updateFilePath As String = String.Format("{0}/pelnodexUpdate.exe", Application.StartupPath)
        Dim vUpdate As New Process()  '변수선언

        With vUpdate.StartInfo
            .Verb = "runas"
            .FileName = updateFilePath

            If HpTest = True Then
                .Arguments = "HpTest"
            Else
                .Arguments = "C3"
            End If
        End With

        vUpdate.Start()
        Me.KillProcesses("pelnodexMain")
        Environment.Exit(0)
    End Sub

    Private Sub Initialize()
        Me._view.Sec = 1200
    End Sub

    Friend Sub OnTenMinuteLater()
        SettingManager.NextAutoUpdateDate = Now.AddMinutes(30)
        SettingManager.updateHoldTimes += 1
    End Sub

    Friend Sub OnShown()
        Me.DecreaseSecAsync()
    End Sub

    Friend Sub OnUpdateClicked(Optional HpTest As Boolean = False)
        Me.Update(HpTest)
    End Sub

    Private Async Sub DecreaseSecAsync()
        While Me._view.Sec > 0 OrElse Me._isUpdateCalled
            Await Task.Delay(1000)
            Me._view.Sec -= 1
        End While

        If Not Me._view.notUpdate Then
            SettingManager.updateHoldTimes = 0
            SettingManager.NextAutoUpdateDate = DateTime.MinValue

            Me.Update()
        End If
    End Sub

End Class
