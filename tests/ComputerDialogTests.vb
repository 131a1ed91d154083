Imports galvaVo

''' <summary>The computer registration dialog (tray menu 컴퓨터등록, frmComputer) and the settings window (설정, frmSetting).</summary>
Public Class ComputerDialogTests
    ''' <summary>
    ''' The machine name in upper case; the seeded row stores it in this form, and the save test
    ''' reads back 'NEWPC' after typing "newpc", so names are stored upper case.
    ''' </summary>
    Private Shared ReadOnly ThisPC As String = Environment.MachineName.ToUpper()

    ''' <summary>Departments 01/06/11 (kt 18xx), two doctors (02 stopped before today), stations 02/03, this computer and one other.</summary>
    Private Shared Function OpenDialog() As frmComputer
        ' Every table the dialog reads is reseeded before the form is made, so each test starts
        ' from the same two computer rows whatever earlier saves or deletes left. Only kt codes
        ' starting with 18 are replaced; other kt rows stay.
        OpenProgramConnection()
        Exec("DELETE FROM kt WHERE kt_code LIKE '18%'")
        Exec("INSERT INTO kt (kt_code, kt_myung) VALUES ('1801', '원무과'), ('1806', '진료실'), ('1811', '병동')")
        Exec("DELETE FROM doctor")
        ' Doctor 02 has a doctor_jungji of 20240101, before today, so it is missing from the
        ' doctor list (74), while OTHERPC's stored row still shows it (56).
        Exec("INSERT INTO doctor (doctor_code, doctor_ymd, doctor_jungji, doctor_myung) VALUES ('01', '20200101', '', '김진료'), ('02', '20200101', '20240101', '이중지')")
        Exec("DELETE FROM bsbase")
        ' The index '1' rows give stations 02 and 03 with names, which cmbSub1 lists after 00
        ' (66); the index '2' row has ward 201 and no station name.
        Exec("INSERT INTO bsbase (bsb_index, bsb_station, bsb_ward, bsb_stationname) VALUES ('1','02','','2병동'), ('1','03','','3병동'), ('2','02','201','')")
        Exec("DELETE FROM computer")
        ' computer_bigo holds the department and sub-departments as two-digit pieces: '110003'
        ' shows as "11 병동", "00 전병동", "03 3병동", and '0602' as "06 진료실", "02 이중지". @p0 is ThisPC.
        Exec("INSERT INTO computer (computer_name, computer_uname, computer_bigo, computer_ip, computer_etc1, computer_etc2, computer_winversion, computer_framework, computer_excludingmessages)
              VALUES (@p0, '간호1', '110003', '10.1.1.5', '2025-01-02 03:04:05', 'AA-BB', '10', '4.8', '1'), ('OTHERPC', '', '0602', '', '', '', '7', '', '')", ThisPC)
        Dim form As New frmComputer
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Finds the single grid row whose first cell equals name (Single throws on none or several)
    ''' and returns the text of its first 11 cells, so the tests never depend on row order.
    ''' </summary>
    Private Shared Function GridRow(form As frmComputer, name As String) As String()
        With form.Spr.Sheets(0)
            Dim r = Enumerable.Range(0, .RowCount).Single(Function(i) .Cells(i, 0).Text = name)
            Return Enumerable.Range(0, 11).Select(Function(c) .Cells(r, c).Text).ToArray()
        End With
    End Function

    <Fact>
    Public Sub DialogListsEveryComputerAndLoadsOneIntoTheFields()
        ' The tray menu 컴퓨터등록 shows the dialog modally, the daemon's timer paused until it closes (Exit).
        Dim demon = Global.galvaVo.My.MyProject.Forms.frmClickDemon
        Dim paused = False
        ' The menu shows the dialog modally, so Invoke (46) returns only after it closes; this
        ' WinForms timer ticks inside that modal loop, where it checks the pause and clicks Exit.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of frmComputer)().FirstOrDefault()
                                    If dialog Is Nothing Then Return
                                    closer.Stop()
                                    ' Taken while the dialog is open: it must be modal and the
                                    ' daemon's timer stopped.
                                    paused = dialog.Modal AndAlso Not demon.tmrDemon.Enabled
                                    dialog.btnExit.PerformClick()
                                End Sub
        closer.Start()
        Invoke(demon, "ComputerToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        closer.Dispose()
        Assert.True(paused)
        Assert.True(demon.tmrDemon.Enabled)
        ' Stopped again so the daemon timer does not tick during the rest of the test.
        demon.tmrDemon.Enabled = False

        Dim form = OpenDialog()
        Assert.Equal(2, form.Spr.Sheets(0).RowCount)
        Assert.Equal({ThisPC, "간호1", "11 병동", "00 전병동", "03 3병동", "", "10.1.1.5", "2025-01-02 03:04:05", "AA-BB", "10 Windows10(Windows2016)", "4.8"},
                     GridRow(form, ThisPC))
        Assert.Equal({"OTHERPC", "", "06 진료실", "02 이중지", "", "", "", "", "", "7 Windows7(Windows2008 R2)", ""}, GridRow(form, "OTHERPC"))
        ' The items use the two digits after the 18 prefix of kt_code with kt_myung, e.g. '1806'
        ' gives "06 진료실".
        Assert.Equal({"01 원무과", "06 진료실", "11 병동"}, form.CmbBu.Items.Cast(Of String))

        ' Double-click on this computer's row: the fields show the row (the IP as this computer's name resolves now).
        Dim row = Enumerable.Range(0, 2).Single(Function(i) form.Spr.Sheets(0).Cells(i, 0).Text = ThisPC)
        ' The double-click is sent to column 1 of the row. Apart from the IP, the fields come from
        ' the stored row: department, sub-departments, times, MAC and versions.
        Invoke(form, "Spr_CellDoubleClick", form.Spr, New FarPoint.Win.Spread.CellClickEventArgs(row, 1, False))
        Assert.Equal({ThisPC, "간호1", "11 병동", "00 전병동", "03 3병동", ComputerIPSeek(ThisPC), "2025-01-02 03:04:05", "AA-BB", "10 Windows10(Windows2016)", "4.8"},
                     {form.txtName.Text, form.TxtUName.Text, form.CmbBu.Text, form.cmbSub1.Text, form.cmbSub2.Text, form.txtIP.Text,
                      form.lblLastTime.Text, form.txtMacAddress.Text, form.lblWindowsVersion.Text, form.lblFrameWork.Text})
        ' The stored computer_excludingmessages '1' checks the box.
        Assert.True(form.chkIsMessages.Checked)
        Assert.Equal({"00 전병동", "02 2병동", "03 3병동"}, form.cmbSub1.Items.Cast(Of String))
        Assert.Equal({"02 2병동", "03 3병동"}, form.cmbSub3.Items.Cast(Of String))

        ' A name typed + Enter loads that computer; department 06 lists the doctors working today.
        form.txtName.Text = "otherpc"
        ' The lower-case name still loads OTHERPC. cmbSub1 shows the stored "02 이중지" as its text
        ' while its list holds only doctor 01. The IP stays empty, as stored.
        Invoke(form, "TxtName_KeyDown", form.txtName, New KeyEventArgs(Keys.Enter))
        Assert.Equal({"06 진료실", "02 이중지", ""}, {form.CmbBu.Text, form.cmbSub1.Text, form.txtIP.Text})
        Assert.False(form.cmbSub2.Visible)
        Assert.Equal({"01 김진료"}, form.cmbSub1.Items.Cast(Of String))

        ' Choosing a department from the list clears the sub-departments and fills their lists.
        form.CmbBu.SelectedIndex = 2
        Assert.Equal({"", "00 전병동", "02 2병동", "03 3병동"}, {form.cmbSub1.Text}.Concat(form.cmbSub1.Items.Cast(Of String)))
        Assert.True(form.cmbSub3.Visible)
        form.CmbBu.SelectedIndex = 0
        Assert.False(form.cmbSub1.Enabled)

        ' Cancel empties the fields. Exit closes the form, which is then disposed.
        Invoke(form, "btnCancel_Click", form.btnCancel, EventArgs.Empty)
        Assert.Equal("", form.txtName.Text & form.CmbBu.Text & form.txtIP.Text & form.lblFrameWork.Text)
        Invoke(form, "btnExit_Click", form.btnExit, EventArgs.Empty)
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub SaveWritesTheRowAndDeleteAsksFirst()
        Dim form = OpenDialog()
        form.txtName.Text = "newpc"
        form.TxtUName.Text = "병동1"
        ' Department 11 with sub-departments 02 and 03 is saved as computer_bigo "110203" (103).
        form.CmbBu.SelectedIndex = 2
        form.cmbSub1.Text = "02 2병동"
        form.cmbSub2.Text = "03 3병동"
        form.txtIP.Text = "10.1.1.7"
        form.chkIsMessages.Checked = True
        Invoke(form, "btnSave_Click", form.btnSave, EventArgs.Empty)

        ' Another computer's versions are not this computer's: a new row has none.
        Dim row = Rows("SELECT * FROM computer WHERE computer_name = 'NEWPC'").Rows(0)
        ' The versions and computer_etc2 are empty because NEWPC is not this computer; the grid
        ' gains the row and the name field is cleared.
        Assert.Equal({"병동1", "110203", "10.1.1.7", "", "", "", "", "", "1"},
                     {row("computer_uname"), row("computer_bigo"), row("computer_ip"), row("computer_etc2"), row("computer_winversion"),
                      row("computer_framework"), row("computer_buildversion"), row("computer_versionname"), row("computer_excludingmessages")})
        Assert.Equal(3, form.Spr.Sheets(0).RowCount)
        Assert.Equal("", form.txtName.Text)

        ' Saving another computer keeps the versions it stored; saving this computer writes its own.
        For Each name In {"otherpc", ThisPC}
            form.txtName.Text = name
            Invoke(form, "btnSave_Click", form.btnSave, EventArgs.Empty)
        Next
        Assert.Equal("7", Value("SELECT computer_winversion FROM computer WHERE computer_name = 'OTHERPC'"))
        Dim build = "", framework = ""
        ' The expected values come from the same helpers the program calls;
        ' getWindowsVersionDetail returns the version and fills build and framework by reference.
        Dim winVersion = modMe.getWindowsVersionDetail("", "", build, framework)
        row = Rows("SELECT * FROM computer WHERE computer_name = @p0", ThisPC).Rows(0)
        Assert.Equal({winVersion, CsWindow.FrameWork.GetVersionText(True), build, framework},
                     {row("computer_winversion"), row("computer_framework"), row("computer_buildversion"), row("computer_versionname")})

        form.txtName.Text = "NEWPC"
        ' Cancel on the confirmation leaves the row in place; OK (127) deletes it, then the grid
        ' shrinks and the name field is cleared.
        Using answer As New MessageBoxAnswer(DialogResult.Cancel)
            Invoke(form, "btnDelete_Click", form.btnDelete, EventArgs.Empty)
            Assert.Equal({"삭제하시겠습니까?"}, answer.Texts)
        End Using
        Assert.Equal("1", Value("SELECT COUNT(*) FROM computer WHERE computer_name = 'NEWPC'"))
        Using answer As New MessageBoxAnswer(DialogResult.OK)
            Invoke(form, "btnDelete_Click", form.btnDelete, EventArgs.Empty)
        End Using
        Assert.Equal("0", Value("SELECT COUNT(*) FROM computer WHERE computer_name = 'NEWPC'"))
        Assert.Equal(2, form.Spr.Sheets(0).RowCount)
        Assert.Equal("", form.txtName.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub SaveRefusesEmptyNameRepeatedSubDepartmentAndBadIp()
        Dim form = OpenDialog()
        ' Sets the fields with department 11 and sub-department 02, saves, and returns the text of
        ' the one message box shown; Single fails if the save shows none or several.
        Dim Save = Function(name As String, sub3 As String, ip As String) As String
                       form.txtName.Text = name
                       form.CmbBu.SelectedIndex = 2
                       form.cmbSub1.Text = "02 2병동"
                       form.cmbSub3.Text = sub3
                       form.txtIP.Text = ip
                       Using answer As New MessageBoxAnswer
                           Invoke(form, "btnSave_Click", form.btnSave, EventArgs.Empty)
                           Return answer.Texts.Single()
                       End Using
                   End Function

        ' A name of one space is refused like an empty one.
        Assert.Equal("컴퓨터이름을 입력하시오...", Save(" ", "", ""))
        ' cmbSub3 equal to cmbSub1 is refused.
        Assert.Equal("세부부서가 중복됩니다.!!", Save("NEWPC", "02 2병동", ""))
        ' Three IP checks follow: a part that is not digits, fewer than four parts, and a part
        ' outside 1 to 254 (255).
        Assert.Equal("아이피는 숫자로만 입력하여야 합니다.!!", Save("NEWPC", "", "10.1.a.7"))
        Assert.Equal("아이피는 입력형식이 맞지 않습니다.!!", Save("NEWPC", "", "10.1.7"))
        Assert.Equal("아이피는 1~254사이의 숫자로만 입력하여야 합니다.!!", Save("NEWPC", "", "10.1.1.255"))
        ' None of the refused saves wrote a row; only the two seeded ones remain.
        Assert.Equal("2", Value("SELECT COUNT(*) FROM computer"))
        form.Close()
    End Sub

    <Fact>
    Public Sub SettingsWindowShowsAndSavesTheAlertOptions()
        ' The stored values are written first, so the window's initial check boxes are known.
        Dim saved As New Global.galvaVo.My.MySettings With {.Alert_TopMost = True, .Alert_Sound = True, .Alert_CenterScreen_Dialog = False}
        saved.Save()

        Invoke(Global.galvaVo.My.MyProject.Forms.frmClickDemon, "설정_Click", Nothing, EventArgs.Empty)
        Dim form = Global.galvaVo.My.MyProject.Forms.frmSetting
        Assert.True(form.Visible)
        Assert.Equal({True, True, False}, {form.chkTopMost.Checked, form.chkSound.Checked, form.chkCenterScreen.Checked})

        form.chkTopMost.Checked = False
        form.chkSound.Checked = False
        form.chkCenterScreen.Checked = True
        ' Save closes and disposes the window; a new MySettings then reads the values it stored.
        form.btnSave.PerformClick()
        Assert.True(form.IsDisposed)
        Dim now As New Global.galvaVo.My.MySettings
        Assert.Equal({False, False, True}, {now.Alert_TopMost, now.Alert_Sound, now.Alert_CenterScreen_Dialog})
        ' With Alert_CenterScreen_Dialog now True, a new alert dialog starts at the screen's
        ' center.
        Using alert As New frmAlertDialog("")
            Assert.Equal(FormStartPosition.CenterScreen, alert.StartPosition)
        End Using
    End Sub
End Class
