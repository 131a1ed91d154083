''' <summary>
''' The notice computer's jobs with the vendor's central server, run through frmClickDemon's own private
''' duties and the controller's service against the stand-in cpm database that SuClient.ini [Server] points at.
''' </summary>
Public Class SyncTests
    ''' <summary>
    ''' Institution code the tests write as site 01's Yoyangno setup and use to match the server's
    ''' rows by cs_code, asa_code and yoyangkiho.
    ''' </summary>
    Private Const Kiho As String = "12345678"

    ''' <summary>
    ''' Evaluated on each access, so it follows the startup folder that the program's own ini reads
    ''' and writes use.
    ''' </summary>
    Private Shared ReadOnly Property Ini As String
        Get
            Return Application.StartupPath & "\SuClient.ini"
        End Get
    End Property

    ''' <summary>
    ''' Reads a setup value by number, under su_kwamok "00" unless another site is given, through
    ''' the shared Value helper.
    ''' </summary>
    Private Shared Function Setup(no As String, Optional kwamok As String = "00") As String
        Return Value("SELECT su_value FROM setup WHERE su_kwamok = @p0 AND su_no = @p1", kwamok, no)
    End Function

    ''' <summary>
    ''' Turns column i of every row into a string array in row order, so an assertion checks both
    ''' the values and their ORDER BY sequence; a DBNull cell becomes an empty string.
    ''' </summary>
    Private Shared Function Col(rows As DataRowCollection, i As Integer) As String()
        Return rows.Cast(Of DataRow).Select(Function(r) r(i).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' One form for the whole class, created on first use, so any state its duties keep carries
    ''' from test to test.
    ''' </summary>
    Private Shared _form As frmClickDemon

    ''' <summary>A form instance whose private duties the tests call (not shown, so its Load does not run).</summary>
    Private Shared Function Form() As frmClickDemon
        ' Site 01's Yoyangno is reset to Kiho on every call because the client-computer test
        ' switches it to another code.
        OpenProgramConnection()
        SetSetup("Yoyangno", Kiho, "01")
        If _form Is Nothing Then _form = New frmClickDemon()
        Return _form
    End Function

    ''' <summary>Waits until the stand-ins' log holds a line with the text after the given length.</summary>
    Private Shared Function StubLogged(text As String, from As Long, Optional seconds As Integer = 20) As Boolean
        ' Polls four times a second, so the default 20 seconds gives 80 reads; only the text after
        ' the first `from` characters is searched, so lines logged by earlier runs of the same
        ' program do not count.
        Dim file = IO.Path.Combine(Application.StartupPath, "stubs.log")
        For i = 1 To seconds * 4
            If IO.File.Exists(file) AndAlso IO.File.ReadAllText(file).Substring(CInt(from)).Contains(text) Then Return True
            Threading.Thread.Sleep(250)
        Next
        Return False
    End Function

    Private Shared Function StubLogLength() As Long
        Dim file = IO.Path.Combine(Application.StartupPath, "stubs.log")
        ' Current length in characters, or 0 when no log exists yet; callers take it just before
        ' an action and pass it to StubLogged.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Length, 0)
    End Function

    <Fact>
    Public Sub NoticeSaveCopiesTheServerNoticesAndTheInstitutionSettings()
        Dim f = Form()
        ' A local nt of the old shape (before the notice/index/file columns) with one notice on the newest date.
        Exec("DROP TABLE IF EXISTS nt")
        ' The old shape has no nt_index column, yet the assertions below read nt_index, so
        ' NoticeSave must bring the table up to date before copying.
        Exec("CREATE TABLE nt (nt_ymd VARCHAR(8) NOT NULL, nt_time VARCHAR(8) NOT NULL, nt_title VARCHAR(100), nt_neyong TEXT, nt_gubun CHAR(1), " &
             "nt_exe VARCHAR(60), nt_etc1 VARCHAR(60), nt_etc2 VARCHAR(60), nt_etc3 VARCHAR(60), PRIMARY KEY (nt_ymd, nt_time))")
        Exec("INSERT INTO nt (nt_ymd, nt_time, nt_title) VALUES ('20260101', '08:00:00', 'local copy')")
        Exec("DELETE FROM cpm.nt")
        ' One row is older than the newest local date and is expected to be skipped, and one
        ' shares the local key and must replace it. The local-clinic row with index 2 is taken
        ' here; the M row and the index-3 hanbang row wait for the second pass.
        Exec("INSERT INTO cpm.nt (nt_ymd, nt_time, nt_title, nt_local, nt_index) VALUES " &
             "('20251231', '09:00:00', 'older than the newest local date', '0', '0'), ('20260101', '08:00:00', 'server copy', '0', '0'), " &
             "('20260102', '10:00:00', 'local clinics', '1', '2'), ('20260103', '10:00:00', 'M clinics', '2', '0'), ('20260104', '10:00:00', 'hanbang', '0', '3')")
        ' cs_etc1 is expected in setup 110, and cs_etc15 "1" in the baselist 999/999 flag.
        Exec("UPDATE cpm.cs SET cs_etc1 = 'Z9', cs_etc15 = '1' WHERE cs_code = @p0", Kiho)
        ' Of the two service periods, setup 100 is expected to take the end date of the later one.
        Exec("REPLACE INTO cpm.asa (asa_code, asa_startymd, asa_endymd) VALUES (@p0, '20200101', '20201231'), (@p0, '20250101', '20291231')", Kiho)
        SetSetup("110", "") : SetSetup("100", "")
        WSREC.Local = "" : WSREC.HanbangYn = False

        Invoke(f, "NoticeSave")

        Dim nt = Rows("SELECT nt_ymd, nt_title, nt_etc1, nt_index FROM nt ORDER BY nt_ymd").Rows
        ' Only the newest local date and later are copied.
        Assert.Equal({"20260101", "20260102"}, Col(nt, 0))
        Assert.Equal("server copy", nt(0)("nt_title"))
        Assert.Equal({"1", "2"}, {nt(1)("nt_etc1"), nt(1)("nt_index")})
        Assert.Equal("Z9", Setup("110"))
        Assert.Equal("20291231", Setup("100"))
        Assert.Equal("1", Value("SELECT bl_myung FROM baselist WHERE bl_gubun = '999' AND bl_code = '999'"))

        ' An 'M' hanbang clinic takes nt_local 0/2 and index 3 too, from the newest local date on; the unit flag goes back to 0.
        Exec("UPDATE cpm.cs SET cs_etc15 = '' WHERE cs_code = @p0", Kiho)
        ' The count rises from 2 to 4 only because an M hanbang clinic also takes the nt_local 2
        ' row and the index-3 row.
        WSREC.Local = "M" : WSREC.HanbangYn = True
        Invoke(f, "NoticeSave")
        Assert.Equal(4, CInt(Value("SELECT COUNT(*) FROM nt")))
        Assert.Equal("0", Value("SELECT nt_etc1 FROM nt WHERE nt_ymd = '20260104'"))
        Assert.Equal("0", Value("SELECT bl_myung FROM baselist WHERE bl_gubun = '999' AND bl_code = '999'"))

        ' Only the newest 100 of a larger batch are copied.
        Exec("INSERT INTO cpm.nt (nt_ymd, nt_time, nt_local, nt_index) SELECT DATE_FORMAT('2026-02-01' + INTERVAL seq DAY, '%Y%m%d'), '09:00:00', '0', '0' FROM seq_1_to_101")
        ' With 101 newer rows and 4 already local, 104 means exactly 100 were copied; the earliest
        ' generated day is the one left out.
        Invoke(f, "NoticeSave")
        Assert.Equal(104, CInt(Value("SELECT COUNT(*) FROM nt")))
        Assert.Null(Value("SELECT nt_ymd FROM nt WHERE nt_ymd = '20260202'"))
        ' WSREC is shared state, so it is put back for the other tests.
        WSREC.Local = "" : WSREC.HanbangYn = False
    End Sub

    <Fact>
    Public Sub JaboEDISettingPutsTheServerValueInTheThirdField()
        Dim f = Form()
        Exec("UPDATE cpm.cs SET cs_etc7 = 'EDI7' WHERE cs_code = @p0", Kiho)
        ' The third comma field takes cs_etc7, and missing fields are padded: "A" becomes "A,
        ' ,EDI7" and an empty value becomes ", ,EDI7", with a space as the blank second field.
        For Each c In {({"A,B,OLD", "A,B,EDI7"}), ({"A,B", "A,B,EDI7"}), ({"A", "A, ,EDI7"}), ({"", ", ,EDI7"})}
            SetSetup("020", c(0))
            Invoke(f, "JaboEDISetting")
            Assert.Equal(c(1), Setup("020"))
        Next
    End Sub

    <Fact>
    Public Sub GrSetupSendUploadsEachSiteAtMostEveryTwoHours()
        Dim f = Form()
        ' With only site 01 left holding a Yoyangno, a single grsetup row is expected.
        Exec("DELETE FROM setup WHERE su_kwamok IN ('02', '03', '04') AND su_no = 'Yoyangno'")
        SetSetup("SangHo", "샘플의원", "01") : SetSetup("003", "k3", "01")
        SetSetup("002", "s2") : SetSetup("201", "s201")
        Exec("DELETE FROM cpm.grsetup")
        ' An empty SEND TIME makes the first call due.
        IniFile_Write(Ini, "GrSetup", "SEND TIME", "")

        Invoke(f, "grSetupSend")
        Dim r = Rows("SELECT * FROM cpm.grsetup").Rows
        Assert.Equal(1, r.Count)
        Assert.Equal({Kiho, "01", "샘플의원", "k3", "s2", "s201"},
                     {r(0)("gs_yoyangno"), r(0)("gs_saup"), r(0)("gs_sangho"), r(0)("gs_ksetup3"), r(0)("gs_svr_2"), r(0)("gs_svr_201")})
        Assert.True(IsDate(IniFile_Read(Ini, "GrSetup", "SEND TIME")))

        ' Within two hours of the last upload nothing is sent.
        SetSetup("SangHo", "changed", "01")
        ' Called again within two hours, the changed name must not reach the server.
        Invoke(f, "grSetupSend")
        Assert.Equal("샘플의원", Value("SELECT gs_sangho FROM cpm.grsetup"))
    End Sub

    <Fact>
    Public Sub ClientComputerUpdateRebuildsTheServerListAndDropsStaleComputers()
        Dim f = Form()
        Exec("DELETE FROM doctor")
        Exec("DELETE FROM computer")
        ' Last-seen stamp of a computer seen the given number of days ago.
        Dim seen = Function(days As Integer) Format(Now.AddDays(-days), "yyyy-MM-dd HH:mm:ss")
        ' Seen now, 15 and 16 days ago, and never: the expected cutoff lies between 15 and 16
        ' days, and a never-seen computer is dropped both locally and from the upload.
        Exec("INSERT INTO computer (computer_name, computer_etc1, computer_ip, computer_etc2, computer_framework) VALUES " &
             "('PC-NOW', @p0, '10.0.0.1', 'AA-BB', '4.0,4.8'), ('PC-15', @p1, '', '', ''), ('PC-16', @p2, '', '', ''), ('PC-NEVER', '', '', '', '')",
             seen(0), seen(15), seen(16))
        Exec("DELETE FROM cpm.clientcomputerlist")
        ' The server rows of this institution are rebuilt, so PC-GONE disappears, while another
        ' institution's PC-OTHER is left alone.
        Exec("INSERT INTO cpm.clientcomputerlist (ccl_gubun, ccl_yoyangkiho, ccl_computername) VALUES ('001', @p0, 'PC-GONE'), ('001', '87654321', 'PC-OTHER')", Kiho)
        IniFile_Write(Ini, "Update Setting", "Client Compueter Update Time", "")

        Invoke(f, "clientComputerUpdate")

        Dim server = Rows("SELECT ccl_yoyangkiho, ccl_computername, ccl_computerip, ccl_macaddress, ccl_framework FROM cpm.clientcomputerlist ORDER BY 2").Rows
        Assert.Equal({"PC-15", "PC-NOW", "PC-OTHER"}, Col(server, 1))
        ' From the framework list "4.0,4.8" only 4.8 is uploaded.
        Assert.Equal({"10.0.0.1", "AA-BB", "4.8"}, {server(1)(2), server(1)(3), server(1)(4)})
        Assert.Equal({"PC-15", "PC-NOW"}, Col(Rows("SELECT computer_name FROM computer ORDER BY 1").Rows, 0))

        ' At most every 3 hours, and never for the vendor's test institutions.
        Exec("DELETE FROM cpm.clientcomputerlist WHERE ccl_yoyangkiho = @p0", Kiho)
        ' The stamp written by the first call blocks this one, so the deleted rows are not
        ' rebuilt.
        Invoke(f, "clientComputerUpdate")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM cpm.clientcomputerlist WHERE ccl_yoyangkiho = @p0", Kiho))
        IniFile_Write(Ini, "Update Setting", "Client Compueter Update Time", "")
        ' With the stamp cleared, 99999999 is still skipped as a test institution.
        SetSetup("Yoyangno", "99999999", "01")
        Invoke(f, "clientComputerUpdate")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM cpm.clientcomputerlist WHERE ccl_yoyangkiho = '99999999'"))
        SetSetup("Yoyangno", Kiho, "01")
    End Sub

    <Fact>
    Public Sub SuClientUpLoadStoresTheIniEncryptedOnceADay()
        Dim f = Form()
        Dim settings As New galvaVo.My.MySettings
        ' An empty upload date makes the upload due.
        settings.SuClient_UpLoadYmd = "" : settings.Save()
        Exec("DELETE FROM cpm.suclient")

        Invoke(f, "SuClientUpLoad")
        ' The ini is read as code page 949 and must match, byte for byte as text, what the server
        ' decrypts.
        Dim iniText = IO.File.ReadAllText(Ini, System.Text.Encoding.GetEncoding(949))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM cpm.suclient WHERE su_yoyangkiho = @p0 AND su_computer = @p1 AND su_encrypt = '1' " &
                                "AND CAST(AES_DECRYPT(UNHEX(su_text), '<AES_KEY>') AS CHAR) = @p2", Kiho, Environment.MachineName, iniText))
        ' A new settings object reads the saved value, which proves the date was persisted.
        Assert.Equal(Format(Now, "yyyyMMdd"), New galvaVo.My.MySettings().SuClient_UpLoadYmd)

        ' Once a day.
        Exec("DELETE FROM cpm.suclient")
        Invoke(f, "SuClientUpLoad")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM cpm.suclient"))
    End Sub

    <Fact>
    Public Sub EmergencyTimerFetchesANewerEmergencyProgramAndStartsIt()
        OpenProgramConnection()
        Dim exe = IO.Path.Combine(Application.StartupPath, "cspEmergency.exe")
        ' The served copy is the row with an empty path, and its date is what the local file must
        ' take.
        Dim served = CDate(Value("SELECT ef_lastwritetime FROM cpm.eclickfiles WHERE ef_filename = 'cspEmergency.exe' AND ef_path = ''"))
        Dim bytes = IO.File.ReadAllBytes(exe)

        ' None local, then an older local copy: fetched, dated as served and started.
        For Each older In {False, True}
            ' The first pass has no local file; the second has one a day older than the served
            ' copy.
            If older Then IO.File.SetLastWriteTime(exe, served.AddDays(-1)) Else IO.File.Delete(exe)
            Dim logAt = StubLogLength()
            ' Constructing the timer runs the check at once; the object is disposed right away.
            Call New EmergencyTimer().Dispose()
            Assert.Equal(served, IO.File.GetLastWriteTime(exe))
            Assert.Equal(bytes, IO.File.ReadAllBytes(exe))
            Assert.True(StubLogged("cspEmergency.exe Main()", logAt))
        Next

        ' The local copy is as new as the served one: nothing is fetched or started.
        Dim lastAt = StubLogLength()
        Call New EmergencyTimer().Dispose()
        ' Only a short two-second wait is needed to show that nothing started.
        Assert.False(StubLogged("cspEmergency.exe", lastAt, 2))
    End Sub

    <Fact>
    Public Sub UpdateGongjiComStartsTheNoticeProgramOnlyOnItsComputer()
        OpenProgramConnection()
        Dim service As New Controllers.ClickDemonService
        ' Setup 125 names the notice computer; the lower-cased name still matches below, so the
        ' comparison ignores case.
        SetSetup("125", "OTHER-PC")
        Dim logAt = StubLogLength()
        service.UpdateGongjiCom()
        Assert.False(StubLogged("pelnodexUpdate.exe", logAt, 2))

        SetSetup("125", COMNAME.ToLower())
        service.UpdateGongjiCom()
        ' The program is started with the argument C1.
        Assert.True(StubLogged("pelnodexUpdate.exe Main(""C1"")", logAt))
    End Sub

    <Fact>
    Public Sub GetMedihomeInfoReadsTheClaimSettings()
        OpenProgramConnection()
        Exec("DELETE FROM doctor")
        ' D1 and D2 are active with doctor_etc15 "1"; D3 is stopped and D4 lacks the flag, so only
        ' D1 and D2, sorted by code, are reservation departments.
        Exec("INSERT INTO doctor (doctor_code, doctor_ymd, doctor_jungji, doctor_myung, doctor_saup, doctor_etc15) VALUES " &
             "('D2', '20000101', '', 'b', '01', '1'), ('D1', '20000101', '', 'a', '01', '1'), ('D3', '20000101', '20010101', 'c', '01', '1'), ('D4', '20000101', '', 'd', '01', '')")
        Dim ci = BaseListR.실손보험청구
        ' Writes the slash-separated fields into the shared BaseListR record, then reads them back
        ' through GetMedihomeInfo.
        Dim info = Function(corp As String, ip As String, port As String, sms As String, wait As String)
                       ci.CIcorpName = corp : ci.CIip = ip : ci.CIport = port : ci.CIsms = sms : ci.ClwaitTime = wait : ci.CIGWdrive = "G"
                       Return modClickDemon.GetMedihomeInfo()
                   End Function

        ' No company: nothing to report.
        Assert.Null(info("", "1.2.3.4", "8080", "1", "10").use)

        Dim m = info("medi/2", "D/1.2.3.4", "8080/2/30000/5000", "5/x", "10/3/24/1")
        Assert.Equal({"test", "medi", "D", "1.2.3.4", "G", "kakako", "payment"}, {m.use, m.companyName, m.gatewayDrive, m.gatewayIp, m.introduction, m.smsType, m.requestSms})
        Assert.Equal({8080, 30000, 10, 3, 24}, {m.gatewayPort, m.gatewaySport, m.waitingMinutes, m.waitingCount, m.reservationHours})
        Assert.Equal(5000.0, m.requestSmsDefaultPrice)
        Assert.True(m.useDirectSendButton)
        Assert.True(m.useMiddlePayment)
        Assert.Equal({"D1", "D2"}, m.reservationDeptCode)

        ' With no suffixes the drive falls back to CIGWdrive "G", the second port to 20101 and the
        ' default price to 10000.
        m = info("medi", "1.2.3.4", "8080", "3", "10")
        Assert.Equal({"prod", "G", "1.2.3.4", "", "", "direct"}, {m.use, m.gatewayDrive, m.gatewayIp, m.introduction, m.smsType, m.requestSms})
        Assert.Equal({20101, 0, 0}, {m.gatewaySport, m.waitingCount, m.reservationHours})
        Assert.Equal(10000.0, m.requestSmsDefaultPrice)
        Assert.False(m.useDirectSendButton)
        Assert.False(m.useMiddlePayment)

        m = info("medi/0", "", "1/1", "4", "")
        Assert.Equal({"no", "reception", "click"}, {m.use, m.requestSms, m.smsType})
        Assert.True(m.useDirectSendButton)
        ' A three-part IP field yields neither IP nor drive, and suffix 9 is treated as prod.
        m = info("medi/9", "a/b/c", "1/3", "2", "")
        Assert.Equal({"prod", "etc", "", ""}, {m.use, m.smsType, m.gatewayIp, m.gatewayDrive})
    End Sub
End Class
