Imports System.IO.MemoryMappedFiles
Imports galvaVo
Imports galvaVo.Controllers
Imports galvaVo.Models
Imports pelnodexControls

''' <summary>
''' The computer message alert, the message window from the tray, the added-order alerts and the
''' outdated-version notice, driven through ClickDemonService / frmClickDemon as the 10-second tick and the tray menu call them.
''' </summary>
Public Class MessageAlertTests

    ''' <summary>
    ''' The yyyyMMdd form matches the stored me_ymd and ad_ymd values.
    ''' </summary>
    Private Shared ReadOnly TodayYmd As String = Format(Today, "yyyyMMdd")

    ''' <summary>
    ''' Puts each test in a known state. It closes leftover windows, empties me and addorder,
    ''' removes the baselist switches the tests toggle and unregisters this computer. It then
    ''' rereads baselist so cached flags match the table, and restores the default alert options.
    ''' </summary>
    Private Shared Sub Prepare()
        OpenProgramConnection()
        CloseForms("frmAlertDialog", "frmMessage", "AlertDialog")
        Exec("DELETE FROM me; DELETE FROM addorder; DELETE FROM baselist WHERE bl_gubun IN ('msg', '메세지', '업데이트')")
        Exec("DELETE FROM computer WHERE computer_name = @p0", COMNAME)
        BaseListDataRead()
        SetAlertOptions(topMost:=True, sound:=False, center:=False)
    End Sub

    ''' <summary>
    ''' The alert windows read these settings when they show, so saving here changes how the next
    ''' alert appears.
    ''' </summary>
    Private Shared Sub SetAlertOptions(topMost As Boolean, sound As Boolean, center As Boolean)
        Dim s As New galvaVo.My.MySettings
        s.Alert_TopMost = topMost
        s.Alert_Sound = sound
        s.Alert_CenterScreen_Dialog = center
        s.Save()
    End Sub

    ''' <summary>
    ''' The defaults give an unread (chk 0) message to this computer, with empty gubun and
    ''' datagubun. The stored time 09:05:30 123456 appears as 09:05 in the alert text.
    ''' </summary>
    Private Shared Sub AddMe(ymd As String, Optional susin As String = Nothing, Optional chk As String = "0", Optional gubun As String = "", Optional datagubun As String = "")
        Exec("INSERT INTO me (me_ymd, me_gubun, me_songsin, me_susin, me_time, me_neyong, me_chk, me_datagubun) " &
             "VALUES (@p0, @p1, '원무과', @p2, '09:05:30 123456', '연락 주세요', @p3, @p4)", ymd, gubun, If(susin, COMNAME), chk, datagubun)
    End Sub

    ''' <summary>Registers this computer with computer_bigo and lets the program read its department (as Load does).</summary>
    Private Shared Sub SetDepartment(bigo As String)
        ' REPLACE deletes any existing row and inserts a new one, so columns not listed, such as
        ' computer_excludingmessages, return to their defaults.
        Exec("REPLACE INTO computer (computer_name, computer_bigo) VALUES (@p0, @p1)", COMNAME, bigo)
        Using frm As New frmClickDemon
            ' A service built before this call still sees the new department afterwards, so the
            ' value lands in state that outlives this disposed form.
            Invoke(frm, "BuseSeekFromComname")
        End Using
    End Sub

    ''' <summary>
    ''' Inserts an active (ad_chk Y) order for chart 1001, dated today unless a date is given.
    ''' ad_etc1 holds '|'-separated entries, each a Y or N flag followed by a computer name.
    ''' MAX(ad_auto) returns the new row because rows are added one at a time.
    ''' </summary>
    Private Shared Function AddOrder(index As String, suname As String, etc1 As String, Optional bscode As String = "",
                                     Optional jinchal As String = "", Optional ymd As String = Nothing) As String
        Exec("INSERT INTO addorder (ad_index, ad_chart, ad_suname, ad_jinchal, ad_message, ad_etc1, ad_chk, ad_ymd, ad_bscode, ad_time) " &
             "VALUES (@p0, '1001', @p1, @p2, 'CBC 추가', @p3, 'Y', @p4, @p5, '10:00:00')", index, suname, jinchal, etc1, If(ymd, TodayYmd), bscode)
        Return Value("SELECT MAX(ad_auto) FROM addorder")
    End Function

    Private Shared Function AddOrderState(auto As String) As String
        ' Joining ad_chk and ad_etc1 lets one assertion check both the row flag and the
        ' per-computer flags.
        Return Value("SELECT CONCAT(ad_chk, ' ', ad_etc1) FROM addorder WHERE ad_auto = @p0", auto)
    End Function

    Private Shared Function AlertTitles() As String()
        ' The titles are sorted so the comparison does not depend on the order the windows opened
        ' in.
        Return OpenForms("AlertDialog").Select(Function(f) f.Controls.OfType(Of Label).Single().Text).OrderBy(Function(t) t).ToArray()
    End Function

    <Fact>
    Public Sub ComputerMessageAlertShowsTheMessageAndOpensTheMessageWindowWhenClosed()
        Prepare()
        ' Non-default options are set here to check that the alert follows them: not top-most, and
        ' centred on screen.
        SetAlertOptions(topMost:=False, sound:=True, center:=True)
        AddMe(TodayYmd)
        Dim service As New ClickDemonService

        service.ShowComputerMessage()
        ' A second call while the alert is open adds no duplicate.
        service.ShowComputerMessage()
        Dim alert = OpenForms("frmAlertDialog").Cast(Of frmAlertDialog).Single()
        ' The text is built from the date as yyyy-MM-dd, the time cut to HH:mm, the sender and the
        ' receiving computer name.
        Assert.Equal(Format(Today, "yyyy-MM-dd") & " 09:05에 원무과(으)로부터" & vbCrLf & COMNAME & " 컴퓨터로 메세지가 도착하였습니다.", alert.lblMessage.Text)
        Assert.False(alert.TopMost)
        Assert.Equal(FormStartPosition.CenterScreen, alert.StartPosition)

        Dim mark = StubLogMark()
        ' OK closes the alert and opens the message window through clickmessageShow(False, "",
        ' True).
        alert.btnOk.PerformClick()
        Assert.Empty(OpenForms("frmAlertDialog"))
        Assert.Contains("clsBojo.clickmessageShow(False, """", True)", StubLogSince(mark))
        Assert.Single(OpenForms("frmMessage"))

        ' No alert while the message window is open, nor on a computer registered with messages excluded.
        service.ShowComputerMessage()
        Assert.Empty(OpenForms("frmAlertDialog"))
        CloseForms("frmMessage")
        Exec("REPLACE INTO computer (computer_name, computer_excludingmessages) VALUES (@p0, '1')", COMNAME)
        ' Once computer_excludingmessages is '1', no alert appears even with the message window
        ' closed.
        service.ShowComputerMessage()
        Assert.Empty(OpenForms("frmAlertDialog"))
    End Sub

    <Fact>
    Public Sub MessageAlertTakesUnreadMessagesOfThisComputerFromTheLastThreeMonths()
        Prepare()
        ' Each row fails exactly one condition: older than three months, already read, gubun 1, or
        ' addressed to another PC. None qualifies, so the result is empty.
        AddMe(Format(Today.AddMonths(-4), "yyyyMMdd"))
        AddMe(TodayYmd, chk:="1")
        AddMe(TodayYmd, gubun:="1")
        AddMe(TodayYmd, susin:="OTHER-PC")
        Assert.Equal("", MeRepository.MeMessageExistsStr())

        ' A future-dated message counts, except with msg/day.
        AddMe(Format(Today.AddDays(1), "yyyyMMdd"))
        Assert.StartsWith(Format(Today.AddDays(1), "yyyy-MM-dd") & " 09:05에 원무과", MeRepository.MeMessageExistsStr())
        ' Tomorrow's message shows with no upper date bound until the msg/day row exists. That row
        ' excludes future dates.
        SetBaseList("msg", "day", "")
        Assert.Equal("", MeRepository.MeMessageExistsStr())

        ' Progress-note messages (me_datagubun A, B) are left out with 메세지.경과기록알림미사용.
        AddMe(TodayYmd, datagubun:="B")
        Assert.StartsWith(Format(Today, "yyyy-MM-dd"), MeRepository.MeMessageExistsStr())
        SetBaseList("메세지", "경과기록알림미사용", "1")
        ' The progress-note flag is checked against cached baselist data, which BaseListDataRead
        ' refreshes here.
        BaseListDataRead()
        Assert.Equal("", MeRepository.MeMessageExistsStr())
        ' Removing both switches and rereading leaves later tests without them.
        Exec("DELETE FROM baselist WHERE bl_gubun IN ('msg', '메세지')")
        BaseListDataRead()
    End Sub

    <Fact>
    Public Sub TrayMessageMenuOpensTheMessageWindowForTheSignedInUser()
        Prepare()
        Using frm As New frmClickDemon
            Dim cont As New ClickDemonController(frm)
            Dim mark = StubLogMark()
            ' The signed-in user id is read from the named shared memory "demon_userid" as UTF-8.
            ' The block exists only inside this Using, so the click happens while it is mapped.
            Using map = MemoryMappedFile.CreateNew("demon_userid", 64)
                Using view = map.CreateViewStream()
                    Dim bytes = System.Text.Encoding.UTF8.GetBytes("doctor1")
                    view.Write(bytes, 0, bytes.Length)
                End Using
                Invoke(frm, "tsmi쪽지_Click", frm.tsmi쪽지, EventArgs.Empty)
            End Using
            ' The tray path calls clickmessageShow(True, user, False), unlike the alert path's
            ' (False, "", True).
            Assert.Contains("clsBojo.clickmessageShow(True, ""doctor1"", False)", StubLogSince(mark))
            Assert.Single(OpenForms("frmMessage"))
            CloseForms("frmMessage")

            ' Signed out (no shared memory): the last known user is kept.
            mark = StubLogMark()
            Invoke(frm, "tsmi쪽지_Click", frm.tsmi쪽지, EventArgs.Empty)
            ' The map is gone by now, yet doctor1 is still passed, so the form keeps the last user
            ' id it read.
            Assert.Contains("clsBojo.clickmessageShow(True, ""doctor1"", False)", StubLogSince(mark))
            CloseForms("frmMessage")
        End Using
    End Sub

    <Fact>
    Public Sub AddedOrderAlertOpensOncePerRowAndOkMarksThisComputerRead()
        Prepare()
        SetDepartment("01")
        ' sharedOrder waits on this computer and NURSE2. mine has NURSE2 already done and this
        ' computer in lower case, showing the name match ignores case. The 03 order does not reach
        ' department 01.
        Dim sharedOrder = AddOrder("01", "홍길동", "Y" & COMNAME & "|YNURSE2")
        Dim mine = AddOrder("01", "김철수", "NNURSE2|Y" & COMNAME.ToLower())
        AddOrder("03", "이영희", "Y" & COMNAME)
        Dim service As New ClickDemonService

        service.ShowAlertAddOrder()
        service.ShowAlertAddOrder()
        Assert.Equal({"`김철수` 님의 추가처방이 있습니다.!!", "`홍길동` 님의 추가처방이 있습니다.!!"}, AlertTitles())
        Dim alerts = OpenForms("AlertDialog").Cast(Of AlertDialog).ToList()
        Assert.All(alerts, Sub(a) Assert.Equal("pelnodexControls", a.ProductName))
        ' The body is the title, a blank line, then ad_message.
        Assert.Equal("`홍길동` 님의 추가처방이 있습니다.!!" & vbNewLine & vbNewLine & "CBC 추가",
                     alerts.Select(Function(a) a.Controls.OfType(Of TextBox).Single().Text).First(Function(t) t.Contains("홍길동")))

        For Each a In alerts
            a.btnOK.PerformClick()
        Next
        Assert.Empty(OpenForms("AlertDialog"))
        ' OK turns only this computer's entry to N. sharedOrder keeps ad_chk Y because NURSE2 is
        ' still pending, while mine becomes N because every entry is N.
        Assert.Equal("Y N" & COMNAME & "|YNURSE2", AddOrderState(sharedOrder))
        Assert.Equal("N NNURSE2|N" & COMNAME.ToLower(), AddOrderState(mine))
        ' Once this computer's entries are N, the orders raise no further alerts.
        service.ShowAlertAddOrder()
        Assert.Empty(OpenForms("AlertDialog"))
    End Sub

    <Fact>
    Public Sub AddedOrderAlertsFollowTheDepartmentAndTheDateRange()
        Prepare()
        Dim service As New ClickDemonService
        ' bsbase ties station 02 to ward 201, so beds whose codes start with 201 belong to it.
        Exec("REPLACE INTO bsbase (bsb_index, bsb_station, bsb_ward) VALUES ('2', '02', '201')")

        ' Ward (11) of station 02 (ward 201, beds 201xx): orders (00) and PRN orders (10) of its wards only.
        SetDepartment("1102")
        AddOrder("00", "환자가", "Y" & COMNAME, bscode:="20105")
        AddOrder("10", "환자나", "Y" & COMNAME, bscode:="20112")
        AddOrder("00", "환자다", "Y" & COMNAME, bscode:="30101")
        AddOrder("20", "환자라", "Y" & COMNAME, bscode:="20105")
        AddOrder("00", "환자마", "YNURSE2", bscode:="20105")
        service.ShowAlertAddOrder()
        Assert.Equal({"`환자가` 님의 추가처방이 있습니다.!!", "`환자나` 님의 PRN 추가처방이 있습니다.!!"}, AlertTitles())
        CloseForms("AlertDialog")

        ' Doctor's room (06): consults and transfers of its own doctor, and only with a part set; other departments get none.
        Exec("DELETE FROM addorder")
        AddOrder("20", "환자바", "Y" & COMNAME, jinchal:="05")
        AddOrder("31", "환자사", "Y" & COMNAME, jinchal:="07")
        ' Department 0605 sees type 20 for doctor 05 as a consult. Type 31 for doctor 07 belongs
        ' to another doctor.
        SetDepartment("0605")
        service.ShowAlertAddOrder()
        Assert.Equal({"`환자바` 님의 새로운 컨설트요청이 있습니다.!!"}, AlertTitles())
        CloseForms("AlertDialog")
        ' Without a part (06), or in another department (02), no alert opens.
        For Each bigo In {"06", "02"}
            SetDepartment(bigo)
            service.ShowAlertAddOrder()
            Assert.Empty(OpenForms("AlertDialog"))
        Next

        ' Today only; with msg/day the last two months up to today.
        Exec("DELETE FROM addorder")
        SetDepartment("01")
        AddOrder("01", "환자아", "Y" & COMNAME, ymd:=Format(Today.AddMonths(-1), "yyyyMMdd"))
        AddOrder("01", "환자자", "Y" & COMNAME, ymd:=Format(Today.AddDays(1), "yyyyMMdd"))
        ' By default only today's orders count, so both the month-old and tomorrow's orders are
        ' skipped. With msg/day the month-old one shows, but tomorrow's still does not.
        service.ShowAlertAddOrder()
        Assert.Empty(OpenForms("AlertDialog"))
        SetBaseList("msg", "day", "")
        service.ShowAlertAddOrder()
        Assert.Equal({"`환자아` 님의 추가처방이 있습니다.!!"}, AlertTitles())
        CloseForms("AlertDialog")
        Exec("DELETE FROM baselist WHERE bl_gubun = 'msg'")
    End Sub

    <Fact>
    Public Sub RightClickOnOkAsksAndMarksEveryOpenAlertRead()
        Prepare()
        SetDepartment("01")
        Dim a = AddOrder("01", "환자가", "Y" & COMNAME)
        Dim b = AddOrder("01", "환자나", "Y" & COMNAME & "|YNURSE2")
        Dim service As New ClickDemonService
        service.ShowAlertAddOrder()
        Dim btn = OpenForms("AlertDialog").Cast(Of AlertDialog).First().btnOK
        ' Invoke calls the protected OnMouseUp directly with a right-button release.
        Dim rightUp = New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0)

        ' MessageBoxAnswer supplies the reply and records the prompt text. With No, both alerts
        ' stay open and no flag changes.
        Using answer As New MessageBoxAnswer(DialogResult.No)
            Invoke(btn, "OnMouseUp", rightUp)
            Assert.Contains("메시지를 전체 확인 처리하시겠습니까?", answer.Texts.Single())
        End Using
        Assert.Equal(2, OpenForms("AlertDialog").Count)
        Assert.Equal("Y Y" & COMNAME, AddOrderState(a))

        ' With Yes, every open alert closes and this computer's entry turns N. a had only this
        ' computer, so its ad_chk becomes N, while b keeps Y for NURSE2.
        Using answer As New MessageBoxAnswer(DialogResult.Yes)
            Invoke(btn, "OnMouseUp", rightUp)
            Assert.Single(answer.Texts)
        End Using
        Assert.Empty(OpenForms("AlertDialog"))
        Assert.Equal("N N" & COMNAME, AddOrderState(a))
        Assert.Equal("Y N" & COMNAME & "|YNURSE2", AddOrderState(b))
    End Sub

    <Fact>
    Public Sub OutdatedComputersGetOneNoticeAnHour()
        Prepare()
        Exec("DELETE FROM proupdateclient; DELETE FROM computer WHERE computer_name IN ('OLD-PC', 'NEW-PC')")
        Exec("INSERT INTO computer (computer_name) VALUES ('OLD-PC'), ('NEW-PC')")
        Exec("INSERT INTO proupdateclient (puc_computername, puc_version) VALUES " &
             "('OLD-PC', 'V10030000'), ('OLD-PC', 'V10040200'), ('NEW-PC', 'V10040200'), ('NEW-PC', 'V10040201'), ('GONE-PC', 'V10000000')")
        Dim service As New ClickDemonService

        ' The job sends only when 업데이트/IsLowVersion names this computer.
        SetBaseList("업데이트", "IsLowVersion", "OTHER-PC")
        service.SendMessageToPreviousVersionComputer()
        Assert.Equal("0", Value("SELECT COUNT(*) FROM me"))

        SetBaseList("업데이트", "IsLowVersion", COMNAME)
        service.SendMessageToPreviousVersionComputer()
        ' The second call inside the hour sends nothing more, leaving one row.
        service.SendMessageToPreviousVersionComputer()
        Dim sent = Rows("SELECT me_susin, me_songsin, me_ymd, me_gubun, me_chk FROM me")
        Assert.Equal(1, sent.Rows.Count)
        ' The notice goes to OLD-PC from a fixed sender, dated today, with empty gubun, and
        ' unread.
        Assert.Equal({"OLD-PC", "- IxneNex -", TodayYmd, "", "0"}, sent.Rows(0).ItemArray.Select(Function(v) v & "").ToArray())
        Exec("DELETE FROM proupdateclient; DELETE FROM computer WHERE computer_name IN ('OLD-PC', 'NEW-PC')")
    End Sub
End Class
