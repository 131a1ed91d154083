Imports System.Text

''' <summary>
''' The automatic SMS jobs of frmClickDemon: queueing (SMSAutoSend and the rules it rests on) and sending (SMSSendData,
''' SMSSend_Click), called through reflection on a form instance that is never shown.
''' </summary>
Public Class SmsTests
    Private Shared form As frmClickDemon

    Private Shared Function Run(name As String, ParamArray args() As Object) As Object
        If form Is Nothing Then form = New frmClickDemon()
        Return Invoke(form, name, args)
    End Function

    Private Shared Function Day(offset As Integer) As String
        Return Format(Today.AddDays(offset), "yyyyMMdd")
    End Function

    ''' <summary>Empty queue, rules and patients; the visit table of this month in jinryo01 (site 1 not Hanbang); setup 137 off.</summary>
    Private Shared Sub Clean()
        OpenProgramConnection()
        For Each t In {"smsautosend", "brsmslist", "wj", "yk", "endo", "it", "piinformation"}
            Exec("DELETE FROM " & t)
        Next
        Exec("CREATE TABLE IF NOT EXISTS jinryo01.jr" & Left(Day(0), 6) & " LIKE cs2002.jr")
        Exec("DELETE FROM jinryo01.jr" & Left(Day(0), 6))
        Exec("DELETE FROM setup WHERE su_kwamok = '01' AND su_no = '011'")
        SetSetup("137", "")
    End Sub

    Private Shared Sub Rule(jogun As String, jogun1 As String, type As String, termDay As Integer, msg As String, Optional sendTime As String = Nothing)
        Exec("INSERT INTO smsautosend (sas_saup, sas_jogun, sas_jogun1, sas_type, sas_termday, sas_sendtime, sas_msg, sas_sender, sas_sendtel) " &
             "VALUES ('01', @p0, @p1, @p2, @p3, @p4, @p5, '갈바의원', '02-555-1234')", jogun, jogun1, type, termDay, If(sendTime, Format(Now, "HHmm")), msg)
    End Sub

    Private Shared Sub Patient(chart As String, name As String, hptel As String, Optional fymd As String = "", Optional visitToday As Boolean = False)
        Exec("INSERT INTO wj (wj_chart, wj_suname, wj_hptel, wj_fymd, wj_jumin) VALUES (@p0, @p1, @p2, @p3, @p4)", chart, name, hptel, fymd, "J" & chart)
        If visitToday Then Exec("INSERT INTO jinryo01.jr" & Left(Day(0), 6) & " (jr_chart, jr_ymd, jr_time, jr_weibgu) VALUES (@p0, @p1, '0900', '2')", chart, Day(0))
    End Sub

    Private Shared Function Queued() As String
        Return String.Join(" | ", Rows("SELECT CONCAT_WS(' ', sms_jogun, sms_chart, sms_hptel, sms_etc2, sms_msg) FROM brsmslist ORDER BY sms_jogun, sms_chart, sms_dup").
                           Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ""))
    End Function

    <Fact>
    Public Sub AutoSendQueuesTheDueRulesPatientsOncePerRuleAndDate()
        Clean()
        ' A missing rule table is created.
        Exec("DROP TABLE smsautosend")
        Run("SMSAutoSend")
        Assert.True(TableExists("", "smsautosend"))

        Rule("01", "", "0", 0, "[NAME]님 첫 방문을 환영합니다 [송신자]")
        Rule("02", "", "0", 0, "[NAME]님 오늘 진료받으셨습니다")
        Rule("06", "1", "1", 1, "[NAME]님 [멘트1] [멘트2]")
        Rule("06", "06", "1", 1, "[NAME]님 [멘트1] [멘트2]")
        Rule("08", "", "0", 1, "[NAME]님 퇴원을 축하합니다")
        Rule("02", "9", "0", 0, "not due", Format(Now.AddHours(3), "HHmm"))
        Patient("S1", "김하나", "010-1234-5678", Day(0), True)      ' new and visiting: 01 and 02
        Patient("S2", "이두리", "010 2345 6789", Day(-30), True)    ' visiting: 02
        Patient("S3", "박세찌", "01098765432")                      ' reserved for tomorrow: 06
        Exec("INSERT INTO yk (yk_chart, yk_ykymd, yk_yktime, yk_gubun, yk_sayugubun) VALUES ('S3', @p0, '1030', '1', '1')", Day(1))
        Patient("S6", "강여섯", "010-3333-4444")                    ' endoscopy tomorrow: 06 with 06
        Exec("INSERT INTO endo (endo_chart, endo_ykymd, endo_yktime) VALUES ('S6', @p0, '0800')", Day(1))
        Patient("S7", "윤일곱", "010-7777-8888")                    ' reserved for surgery: not reason 1
        Exec("INSERT INTO yk (yk_chart, yk_ykymd, yk_yktime, yk_gubun, yk_sayugubun) VALUES ('S7', @p0, '1100', '2', '2')", Day(1))
        Patient("S4", "최네찌", "016-555-1234")                     ' discharged yesterday: 08
        Exec("INSERT INTO it (it_chart, it_gubun, it_ibymd, it_teymd) VALUES ('S4', '2', @p0, @p1)", Day(-5), Day(-1))
        Patient("S5", "정다섯", "010-5555-6666", Day(0))             ' registered without a visit: nothing

        Run("SMSAutoSend")
        Run("SMSAutoSend")

        Dim tomorrow = Today.AddDays(1)
        Assert.Equal($"01 S1 010-1234-5678 {Day(0)} 김하나님 첫 방문을 환영합니다 갈바의원 | " &
                     $"02 S1 010-1234-5678 {Day(0)} 김하나님 오늘 진료받으셨습니다 | " &
                     $"02 S2 010-2345-6789 {Day(0)} 이두리님 오늘 진료받으셨습니다 | " &
                     $"06 S3 010-9876-5432 {Day(1)} 박세찌님 {tomorrow:yyyy}년 {tomorrow:MM}월 {tomorrow:dd}일 10시 30분 진료예약 | " &
                     $"06 S6 010-3333-4444 {Day(1)} 강여섯님 {tomorrow:yyyy}년 {tomorrow:MM}월 {tomorrow:dd}일 08시 00분 내시경/초음파예약 | " &
                     $"08 S4 016-555-1234 {Day(-1)} 최네찌님 퇴원을 축하합니다", Queued())
        Assert.Equal("6 6 N N 1", Value("SELECT CONCAT_WS(' ', COUNT(*), COUNT(DISTINCT sms_num), MAX(sms_click), MAX(sms_center), MAX(sms_dup)) FROM brsmslist"))
    End Sub

    <Fact>
    Public Sub PhoneNumbersAndConsentDecideWhoIsQueued()
        Clean()
        Rule("02", "", "0", 0, "[NAME]")
        Patient("P1", "A", "010-1234-5678", , True)
        Patient("P2", "B", "011-234-5678", , True)        ' 10 digits: 3-3-4
        Patient("P3", "C", "(010) 9999.8888", , True)
        Patient("P4", "D", "02-1234-5678", , True)        ' landline
        Patient("P5", "E", "010-123-456", , True)         ' too short
        Patient("P6", "F", "010-1234-56789", , True)      ' too long
        Run("SMSAutoSend")
        Assert.Equal($"02 P1 010-1234-5678 {Day(0)} A | 02 P2 011-234-5678 {Day(0)} B | 02 P3 010-9999-8888 {Day(0)} C", Queued())

        ' Setup 137: only patients whose resident number is in piinformation.
        Exec("DELETE FROM brsmslist")
        Exec("INSERT INTO piinformation (pi_jumin) VALUES ('JP3')")
        SetSetup("137", "Y")
        Run("SMSAutoSend")
        SetSetup("137", "")
        Assert.Equal($"02 P3 010-9999-8888 {Day(0)} C", Queued())
    End Sub

    <Fact>
    Public Sub LongMessagesAreQueuedInPartsOfAtMost80Bytes()
        Clean()
        Dim saR As New SMSAutoRecord With {.Saup = "01", .Jogun = "02", .Jogun1 = "", .Msg = "[NAME]님, " & New String("x"c, 69) & "가나다라마바사아자차카타파하 " & New String("y"c, 70) & "\끝", .sender = "갈바의원"}
        Run("SMSAdd", saR, "L1", "홍길동", "010-1234-5678", Day(0), "", "")

        Dim ks = Encoding.GetEncoding(949)
        Dim parts = Rows("SELECT sms_msg, sms_num, sms_dup FROM brsmslist ORDER BY sms_dup").Rows.Cast(Of DataRow)().ToList()
        Assert.Equal({1, 2, 3}, parts.Select(Function(r) CInt(r("sms_dup"))))
        Assert.Single(parts.Select(Function(r) r("sms_num")).Distinct())
        Assert.All(parts, Sub(r) Assert.True(ks.GetByteCount(r("sms_msg") & "") <= 80))
        ' The Korean character that would cross byte 80 starts the next part.
        Assert.Equal(79, ks.GetByteCount(parts(0)("sms_msg") & ""))
        Assert.Equal(saR.Msg.Replace("[NAME]", "홍길동"), String.Concat(parts.Select(Function(r) r("sms_msg") & "")))

        ' The texts' cleaners cut at a size; a size past the end keeps the whole text.
        Assert.Equal({"O`N", "O`Neil", "O\'Neil"}, {modMe.GetStr("O'Neil", 3), modMe.GetStr("O'Neil", 10), modMe.SqlStr("O'Neil", 10)})
    End Sub

    <Fact>
    Public Sub SendingWritesTheClickServerAndStopsWhereTheGatewayCannotBeReached()
        Clean()
        SetSetup("219", "2,Y,GALVA01")
        SetSetup("220", "smsdb")
        SetSetup("221", "pw")
        SetSetup("222", "127.0.0.1,sa")
        For Each kv In {({"SaupNo", "123-45-67890"}), ({"Daepyo", "갈대표"}), ({"SangHo", "갈바의원"}), ({"Yoyangno", "12345678"})}
            SetSetup(kv(0), kv(1), "01")
        Next
        Exec("DELETE FROM cpm.smslist")
        Dim saR As New SMSAutoRecord With {.Saup = "01", .Jogun = "02", .Jogun1 = "", .Msg = "[NAME]님 안녕하세요", .sender = "갈바의원", .sendTel = "02-555-1234"}
        Run("SMSAdd", saR, "C1", "김하나", "010-1234-5678", Day(0), "", "")

        ' The SMS gateway is an MSSQL server: without it the job stops before any row is sent or flagged, and it leaves
        ' no connection to the click server open (Server2Con's connections are the only ones without a database).
        For i = 1 To 3
            Run("SMSSendData")
        Next
        Assert.Equal("N N", Value("SELECT CONCAT_WS(' ', sms_click, sms_center) FROM brsmslist"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM cpm.smslist"))
        Assert.InRange(CInt(Value("SELECT COUNT(*) FROM information_schema.processlist WHERE user = 'app' AND db IS NULL")), 0, 1)

        ' The click-server write, on the vendor server (cpm) that Server2Con opens.
        Dim args() As Object = {New MySqlConnection}
        Assert.True(CBool(Run("Server2Con", args)))
        Dim row = Rows("SELECT * FROM brsmslist").Rows(0)
        Assert.True(CBool(Run("SMSSend_Click", row, args(0))))
        Assert.Equal($"123-45-67890 갈대표 갈바의원 12345678 GALVA01 1 C1 김하나 010-1234-5678 1 김하나님 안녕하세요 갈바의원 02-555-1234 {row("sms_sendymd")}",
                     Value("SELECT CONCAT_WS(' ', sms_saupno, sms_daepyo, sms_sangho, sms_yoyangno, sms_branchno, sms_reserve, sms_chart, sms_name, " &
                           "sms_hptel, sms_dup, sms_msg, sms_sender, sms_sendtel, sms_sendymd) FROM cpm.smslist"))
        Assert.Matches("^\d{14}$", Value("SELECT sms_regymd FROM cpm.smslist"))

        ' A row already sent to the click server is not sent again, but its click step counts as done, so its center send is retried.
        row("sms_click") = "Y"
        Assert.True(CBool(Run("SMSSend_Click", row, args(0))))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM cpm.smslist"))
        CType(args(0), MySqlConnection).Close()
    End Sub
End Class
