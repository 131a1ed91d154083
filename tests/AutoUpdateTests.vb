Imports System.Diagnostics
Imports galvaVo
Imports galvaVo.Controllers

''' <summary>
''' The automatic update prompt (ClickDemonController.TryAutoUpdate / getSetting, FormManager, FrmAutoUpdate) and
''' the start of the updater, which ends the process (Environment.Exit): that part runs in a child process, the xunit
''' console running UpdaterStartsAndTheDaemonEnds again. Dispose leaves nothing due behind for other tests' ticks.
''' </summary>
Public Class AutoUpdateTests
    Implements IDisposable

    ''' <summary>
    ''' When this environment variable is present, the process is the child. Its value selects the
    ''' run that RunChild performs.
    ''' </summary>
    Private Const ChildVariable As String = "GT_UPDATE_CHILD"
    Private ReadOnly Computer As String = Environment.MachineName

    Private Sub Prepare(installedAt As Date, ParamArray listed() As String)
        OpenProgramConnection()
        ' Closes any prompt left open, so UpdateForm finds only the one this test opens.
        CloseUpdateForms()
        Exec("DELETE FROM proupdateclient WHERE puc_computername = @p0", Computer)
        Exec("INSERT INTO proupdateclient (puc_computername, puc_version, puc_date) VALUES (@p0, 'V25010100', @p1)", Computer, installedAt)
        Exec("DELETE FROM cpm.versionlist")
        For Each v In listed
            ' "V25120100" is a release, "V25120200:<computers>" a test update for those computers.
            Exec("INSERT INTO cpm.versionlist (vl_version, vl_test) VALUES (@p0, @p1)", Split(v, ":")(0), If(v.Contains(":"), Split(v, ":")(1), ""))
        Next
        SettingManager.SetUpdateTime = False
    End Sub

    Private Shared Sub CloseUpdateForms()
        For Each f In OpenForms("FrmAutoUpdate").Cast(Of FrmAutoUpdate)
            f.notUpdate = True
            f.Close()
        Next
    End Sub

    Private Shared Function UpdateForm() As FrmAutoUpdate
        ' SingleOrDefault returns Nothing when no prompt is open and throws when two are, so the
        ' tests also prove the prompt opened once. DoEvents runs pending messages before the test
        ' reads the form.
        Dim frm = OpenForms("FrmAutoUpdate").Cast(Of FrmAutoUpdate).SingleOrDefault()
        Application.DoEvents()
        Return frm
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseUpdateForms()
        Exec("DELETE FROM proupdateclient WHERE puc_computername = @p0", Computer)
        ' Leaves exactly one release listed, with an empty vl_test.
        Exec("DELETE FROM cpm.versionlist; INSERT INTO cpm.versionlist (vl_version, vl_date, vl_test) VALUES ('V25120100', '2025-12-01 09:00:00', '')")
        SettingManager.SetUpdateTime = False
        SettingManager.UpdateTime = ""
        SettingManager.updateHoldTimes = 0
        SettingManager.NextAutoUpdateDate = Date.MinValue
    End Sub

    ''' <summary>
    ''' The test update's button, the timed update (AutoUpdate, as the 20-second tick calls it, on a clock set by
    ''' faketime) and the end of the countdown each start pelnodexUpdate.exe with its argument and end the daemon (exit
    ''' code 0 before the test finishes); outside 09:00-18:00 AutoUpdate starts nothing.
    ''' </summary>
    <Fact>
    Public Sub UpdaterStartsAndTheDaemonEnds()
        Dim child = Environment.GetEnvironmentVariable(ChildVariable)
        If child IsNot Nothing Then
            RunChild(child)
            ' Reaching this line means nothing ended the process. The child then fails with this
            ' message, which the parent expects wherever nothing may start.
            Throw New Xunit.Sdk.XunitException("the updater did not start")
        End If

        ' child run, clock (faketime) or "", the updater's argument or "" when nothing may start
        For Each run In {({"HpTest", "", "HpTest"}), ({"timed", "09:00:30", "C3"}), ({"countdown", "", "C3"}),
                         ({"timed", "08:59:30", ""}), ({"timed", "18:01:00", ""})}
            ' For example, ("timed", "09:00:30", "C3") runs AutoUpdate at a faked 09:00:30 and
            ' expects the updater to start with "C3". The mark limits the stub log check to
            ' entries written by this run.
            Dim mark = StubLogMark()
            Dim xunit = "mono xunit.console.exe galvaVo.Tests.dll -noappdomain -parallel none -method " &
                        GetType(AutoUpdateTests).FullName & "." & NameOf(UpdaterStartsAndTheDaemonEnds)
            ' faketime is prefixed only when a clock is given, and -parallel none keeps the child
            ' to a single test at a time.
            Dim psi As New ProcessStartInfo("bash", "-c '" & If(run(1) = "", "", $"faketime ""{Today:yyyy-MM-dd} {run(1)}"" ") & xunit & "'") With {
                .WorkingDirectory = Application.StartupPath, .UseShellExecute = False, .RedirectStandardOutput = True}
            psi.EnvironmentVariables(ChildVariable) = run(0)
            Using p = Process.Start(psi)
                ' Output is read asynchronously so the child cannot stall on a full pipe. A child
                ' still running after 120 s is killed.
                Dim output = p.StandardOutput.ReadToEndAsync()
                If Not p.WaitForExit(120000) Then p.Kill()
                output.Wait(10000)
                Dim runName = String.Join(" ", run)
                If run(2) = "" Then
                    Assert.True(output.Result.Contains("the updater did not start"), runName & ": " & output.Result)
                    Assert.DoesNotContain("pelnodexUpdate.exe", StubLogSince(mark))
                Else
                    ' Exit code 0 without xunit's "Finished:" summary means the process ended
                    ' partway through the test, as Environment.Exit does.
                    Assert.True(p.ExitCode = 0 AndAlso Not output.Result.Contains("Finished:"), runName & ": " & output.Result)
                    Assert.Contains("pelnodexUpdate.exe Main(""" & run(2) & """)", StubLogSince(mark, "pelnodexUpdate.exe", 20))
                End If
            End Using
        Next
    End Sub

    Private Sub RunChild(run As String)
        Dim frm As New frmClickDemon
        Dim cont As New ClickDemonController(frm)
        Select Case run
            Case "HpTest"
                ' The test update lists another computer and this one; the installation is three
                ' days old.
                Prepare(Now.AddDays(-3), "V25120200:OTHER-PC," & Computer)
                Invoke(cont, "TryAutoUpdate")
                UpdateForm().btnUpdate.PerformClick()
            Case "timed"
                Prepare(Now.AddDays(-1), "V25120100")
                SettingManager.SetUpdateTime = True
                ' The set time "0000" has already passed, so whether anything starts depends only
                ' on the faked clock: 09:00:30 starts the update, while 08:59:30 and 18:01:00
                ' start nothing.
                SettingManager.UpdateTime = "0000"
                cont.AutoUpdate()
            Case "countdown"
                Prepare(Now.AddDays(-3), "V25120100")
                Invoke(cont, "TryAutoUpdate")
                ' Sec = 1 lets the countdown end almost at once. The loop pumps messages for up to
                ' 15 s so the form's timer can fire.
                UpdateForm().Sec = 1
                Dim until = Now.AddSeconds(15)
                While Now < until
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
        End Select
    End Sub

    <Fact>
    Public Sub UpdateIsDueAtTheSetTimeOrTwoDaysAfterTheLastUpdateOrPostponement()
        Prepare(#2025-01-05 10:00#)
        ' V29000001 is above V29000000 and is not taken, so settingUpdate reads the date of
        ' V25060100.
        Exec("INSERT INTO proupdateclient (puc_computername, puc_version, puc_date) VALUES (@p0, 'V25060100', '2025-06-03 11:30'), (@p0, 'V29000001', '2025-07-01')", Computer)
        Using frm As New frmClickDemon
            Dim cont As New ClickDemonController(frm)
            Dim due = Function() CBool(Invoke(cont, "getSetting"))

            ' The last update is the date of the highest version below V29000000, or now without one.
            Invoke(cont, "settingUpdate")
            Assert.Equal(#2025-06-03 11:30#, SettingManager.LastAutoUpdateDate)
            Exec("DELETE FROM proupdateclient WHERE puc_computername = @p0", Computer)
            Invoke(cont, "settingUpdate")
            Assert.InRange(SettingManager.LastAutoUpdateDate, Now.AddMinutes(-1), Now)

            ' With a set time: once a day, from that time on.
            SettingManager.SetUpdateTime = True
            SettingManager.UpdateTime = "0000"
            ' LastAutoUpdateDate was just set to now, so today's update already counts as done.
            Assert.False(due())
            SettingManager.LastAutoUpdateDate = Now.AddDays(-1)
            Assert.True(due())
            ' "2359" has not yet been reached today, so nothing is due.
            SettingManager.UpdateTime = "2359"
            Assert.False(due())

            ' Without: two days after the last update, or after the postponement when that is later.
            SettingManager.SetUpdateTime = False
            ' The last update was one day ago, short of two.
            Assert.False(due())
            ' Two days and one minute ago is past the two-day mark.
            SettingManager.LastAutoUpdateDate = Now.AddDays(-2).AddMinutes(-1)
            Assert.True(due())
            ' A postponement still ahead outweighs the two days that have passed.
            SettingManager.NextAutoUpdateDate = Now.AddMinutes(30)
            Assert.False(due())
            SettingManager.NextAutoUpdateDate = Now.AddMinutes(-1)
            Assert.True(due())
        End Using
    End Sub

    <Fact>
    Public Sub PromptOpensOnceForANewerReleaseOrATestUpdateOfThisComputer()
        Using frm As New frmClickDemon
            Dim cont As New ClickDemonController(frm)

            For Each none In {({"V25010100", "V25120200:OTHER-PC"}), ({"V25120100"})}
                ' Nothing newer listed for this computer; or a newer release, but updated yesterday.
                Prepare(If(none.Length = 2, Now.AddDays(-3), Now.AddDays(-1)), none)
                Invoke(cont, "TryAutoUpdate")
                Assert.Null(UpdateForm())
            Next

            Prepare(Now.AddDays(-3), "V25010100", "V25120100")
            Invoke(cont, "TryAutoUpdate")
            ' A second call must not open a second prompt; UpdateForm would throw on two.
            Invoke(cont, "TryAutoUpdate")
            Dim upd = UpdateForm()
            ' A release prompt offers "업데이트" and starts its countdown at 1200.
            Assert.Equal({"업데이트", "1200"}, {upd.btnUpdate.Text, CStr(upd.Sec)})

            Prepare(Now.AddDays(-3), "V25120200:" & Computer)
            Invoke(cont, "TryAutoUpdate")
            Assert.Equal("테스트업데이트", UpdateForm().btnUpdate.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PromptPostponesAtMostFiveTimesAndTakesAnUpdateTimeFromNineToSix()
        Prepare(Now.AddDays(-3), "V25120100")
        Using frm As New frmClickDemon
            Dim cont As New ClickDemonController(frm)
            Invoke(cont, "TryAutoUpdate")
            Dim upd = UpdateForm()
            Assert.True(upd.btnTenMinUpdate.Enabled)
            Assert.Contains("( 1 / 5 )", upd.btnTenMinUpdate.Text)
            ' Postponing closes the prompt, counts one postponement and sets the next due time 30
            ' minutes ahead.
            upd.btnTenMinUpdate.PerformClick()
            Assert.Null(UpdateForm())
            Assert.Equal(1, SettingManager.updateHoldTimes)
            Assert.InRange(SettingManager.NextAutoUpdateDate, Now.AddMinutes(29), Now.AddMinutes(30))
            ' While the postponement is pending, no prompt opens.
            Invoke(cont, "TryAutoUpdate")
            Assert.Null(UpdateForm())

            ' With all five postponements used, the button is disabled.
            SettingManager.updateHoldTimes = 5
            SettingManager.NextAutoUpdateDate = Date.MinValue
            Invoke(cont, "TryAutoUpdate")
            upd = UpdateForm()
            Assert.False(upd.btnTenMinUpdate.Enabled)

            upd.dtpUpdateTime.Value = Today.AddHours(8).AddMinutes(59)
            ' MessageBoxAnswer answers OK and records the message text; 08:59 is refused and the
            ' prompt stays open.
            Using answer As New MessageBoxAnswer(DialogResult.OK)
                upd.btnSetting.PerformClick()
                Assert.Contains("시간은 09:00부터 18:00까지로 설정하세요.!!", answer.Texts.Single())
            End Using
            Assert.False(SettingManager.SetUpdateTime)
            Assert.Same(upd, UpdateForm())

            ' 18:00 is accepted, so the upper bound of the range is inclusive.
            upd.dtpUpdateTime.Value = Today.AddHours(18)
            upd.btnSetting.PerformClick()
            Assert.Null(UpdateForm())
            Assert.True(SettingManager.SetUpdateTime)
            Assert.Equal("1800", SettingManager.UpdateTime)
        End Using
    End Sub
End Class
