''' <summary>
''' The import of PACS reading reports into the chart (PacsReportManagement.Run, and ClickDemonService.UpdatePacsReports
''' that the daemon calls every 20 s): the vendor tables of setup 19, PacsSave's rows in gd09, breport and ch.
''' </summary>
Public Class PacsReportTests
    ''' <summary>
    ''' The orders are dated in January 2024, so their chart rows live in the monthly table
    ''' ch202401.
    ''' </summary>
    Private Const Ymd As String = "20240105"
    Private Const Ch As String = "ch202401"

    ''' <summary>Empty chart and vendor tables; doctors 11 (orders) and 22 (reads); the site's Yoyangno.</summary>
    Private Shared Sub Clean(vendor As String)
        ' Creates the monthly table like ch if it is missing. It then empties every table the
        ' import touches, so counts start at zero and each test's first report gets the same
        ' number.
        OpenProgramConnection()
        Exec("CREATE TABLE IF NOT EXISTS " & Ch & " LIKE ch")
        For Each t In {"ak", Ch, "gd09", "breport", "wj", "it", "doctor", "khealthreport", "order_table", "pacs_report", "resresulttab", "hisreadingtab"}
            Exec("DELETE FROM " & t)
        Next
        Exec("INSERT INTO doctor (doctor_code, doctor_ymd, doctor_name, doctor_meonheo) VALUES ('11', '20000101', '김처방', '11111'), ('22', '20000101', '박판독', '22222')")
        SetSetup("Yoyangno", "12345678", "01")
        ' Setup 019 selects which vendor's tables the run reads.
        SetSetup("019", vendor)
    End Sub

    ''' <summary>An order with its access number (ak), its chart row (ch) and its patient (wj).</summary>
    Private Shared Sub Order(access As String, chart As String, jyAuto As Integer, myung As String, Optional weibgu As String = "2")
        ' ak links the access number to the chart, the visit (jyAuto), doctor 11 and ak_jrauto
        ' 500. The ch row carries the exam name. INSERT IGNORE keeps a wj row inserted earlier
        ' with more fields.
        Exec("INSERT INTO ak (ak_accessnumber, ak_saup, ak_weibgu, ak_chart, ak_yuhyung, ak_jinchal, ak_ymd, ak_dup, ak_jrauto, ak_jyauto) " &
             "VALUES (@p0, '01', @p1, @p2, '01', '11', @p3, 1, 500, @p4)", access, weibgu, chart, Ymd, jyAuto)
        Exec("INSERT INTO " & Ch & " (ch_saup, ch_weibgu, ch_chart, ch_yuhyung, ch_jinchal, ch_ymd, ch_jyauto, ch_gubun, ch_yscode, ch_myung) " &
             "VALUES ('01', @p0, @p1, '01', '11', @p2, @p3, '05', 'HA401', @p4)", weibgu, chart, Ymd, jyAuto, myung)
        Exec("INSERT IGNORE INTO wj (wj_chart, wj_suname, wj_jumin) VALUES (@p0, '홍길동', '8001011234567')", chart)
    End Sub

    Private Shared Function Report(chart As String) As String
        ' Value returns the first row, so with ORDER BY bre_auto this is the chart's earliest
        ' report.
        Return Value("SELECT CONCAT_WS('|', bre_num, bre_result, bre_pandokjinchal, bre_docname, bre_meonheo, bre_etc1) FROM breport WHERE bre_chart = @p0 ORDER BY bre_auto", chart)
    End Function

    Private Shared Function ChartRow(chart As String) As String
        ' When the report is linked, ch_submyung takes its number and ch_savechk becomes 1.
        Return Value("SELECT CONCAT_WS('|', ch_submyung, ch_savechk) FROM " & Ch & " WHERE ch_chart = @p0", chart)
    End Function

    <Fact>
    Public Sub HealthHubReadingIsWrittenIntoTheChartByTheDaemonsJob()
        Clean("M")
        ' The job proceeds only when Pacs/Pacs names this computer.
        SetBaseList("Pacs", "Pacs", COMNAME)
        ' The patient's name has an apostrophe; a second exam of the same visit is read in the same run.
        Exec("INSERT INTO wj (wj_chart, wj_suname, wj_jumin, wj_tel, wj_post, wj_juso) VALUES ('C1', 'O''Neil', '8001011234567', '02-555-1234', '06236', '서울 강남구')")
        Order("HH1", "C1", 71, "흉부 X-ray")
        Order("HH2", "C1", 72, "PNS Water's view")
        Exec("INSERT INTO order_table (accession_number, report, approve_date, approve_time, status) VALUES ('HH1', '폐야 깨끗함', '20240106', '093000', 'AP'), " &
             "('HH2', '이상 없음', '20240106', '094000', 'AP')")
        ' The KHealth flag is set in memory for this run only. The Finally block clears it so
        ' other tests write nothing to khealthreport.
        BaseListData.KHealth.사용여부 = True
        Try
            Dim service As New Controllers.ClickDemonService
            service.UpdatePacsReports()
        Finally
            BaseListData.KHealth.사용여부 = False
        End Try

        ' No reading doctor is given: the ordering doctor's code and name.
        Assert.Equal("2024010001|【 흉부 X-ray 】" & vbCrLf & "폐야 깨끗함|11|김처방|11111|20240106", Report("C1"))
        Assert.Equal("2024010001|1", ChartRow("C1"))
        ' One gd09 row serves both exams: received today, time and date from the first approval,
        ' jrauto 500 taken from ak.
        Assert.Equal(Format(Today, "yyyyMMdd") & " 093000 20240106 M 1 500 09",
                     Value("SELECT CONCAT_WS(' ', gd_jupymd, gd_time, gd_cymd, gd_sex, COUNT(*), gd_jrauto, gd_gubun) FROM gd09 WHERE gd_chart = 'C1'"))
        ' Both exams' reports hang on the one master record and carry the patient's name, phone, postcode and address.
        Assert.Equal("71 1 O'Neil 02-555-1234 06236 서울 강남구|72 1 O'Neil 02-555-1234 06236 서울 강남구",
                     Value("SELECT GROUP_CONCAT(CONCAT_WS(' ', bre_jyauto, bre_gdauto = (SELECT gd_auto FROM gd09), bre_suname, bre_tel, bre_post, bre_juso) " &
                           "ORDER BY bre_jyauto SEPARATOR '|') FROM breport"))
        Assert.Equal("【 PNS Water's view 】" & vbCrLf & "이상 없음", Value("SELECT kh_conclusion FROM khealthreport WHERE kh_accessionnumber = 'HH2'"))
        ' Each imported row's status goes from AP to FN.
        Assert.Equal("FN", Value("SELECT status FROM order_table"))
        ' The khealthreport row carries the site's Yoyangno, the chart, the access number, the
        ' doctor, the approval date and time, and "final".
        Assert.Equal("12345678 C1 HH1 김처방 20240106 093000 final",
                     Value("SELECT CONCAT_WS(' ', kh_organizationid, kh_patientid, kh_accessionnumber, kh_reportdoctor, kh_reportdate, kh_reporttime, kh_reportstatus) FROM khealthreport"))
    End Sub

    <Fact>
    Public Sub TwoOtherVendorsReadingsReachTheChartAndUnknownNumbersAreOnlyMarked()
        ' 4: pacs_report, the reading doctor found by name.
        Clean("4")
        Order("T1", "C2", 72, "복부 초음파")
        ' Only the T1 row with status 2 is imported. NOPE matches no order and is only flagged
        ' read, and the status 1 row stays NULL, giving "1 1 NULL" by oID.
        Exec("INSERT INTO pacs_report (pacsocsbridgekey, reporttext, timedate, readingdr, status, type, readflag) VALUES " &
             "('T1', '간 종괴 없음', '2024-01-07 14:20:00', '박판독', '2', 'C', NULL), ('NOPE', '?', '2024-01-07 14:30:00', '박판독', 'Y', 'E', 0), " &
             "('T1', 'not final', '2024-01-07 14:40:00', '박판독', '1', 'C', NULL)")
        Dim run As New PacsReportManagement
        run.Run()
        ' 박판독 is found by name, which gives code 22 and licence 22222. The date comes from
        ' timedate, and gd_time from its time part.
        Assert.Equal("2024010001|【 복부 초음파 】" & vbCrLf & "간 종괴 없음|22|박판독|22222|20240107", Report("C2"))
        Assert.Equal("2024010001|1", ChartRow("C2"))
        Assert.Equal("1 1", Value("SELECT CONCAT_WS(' ', COUNT(*), gd_time = '142000') FROM gd09"))
        Assert.Equal("1 1 NULL", Value("SELECT GROUP_CONCAT(IFNULL(readflag, 'NULL') ORDER BY oID SEPARATOR ' ') FROM pacs_report"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM breport"))

        ' 6: the PACSPLUS table kept locally, the reading doctor found by name as its ID is not a two-digit code; an
        ' inpatient's ward goes into gd09.
        Clean("6")
        Order("R1", "C3", 73, "뇌 CT", "1")
        ' weibgu 1 makes the patient an inpatient, and this it row supplies ward 0305 for
        ' gd_bscode.
        Exec("INSERT INTO it (it_chart, it_ibymd, it_bscode) VALUES ('C3', '20240101', '0305')")
        Exec("INSERT INTO resresulttab (AccessNumber, patientid, RESSTATUS, Opinion1, Orderdate, studydate, PhysicianID, PhysicianName, ReadingDate) VALUES " &
             "('R1', 'C3', 'N', '출혈 없음', '20240105', '20240105', 'D22', '박판독', '20240108101500'), ('UNKNOWN', 'C9', 'N', '?', '', '', '22', '', '')")
        run.Run()
        ' This vendor adds a second CRLF after the title. The date is studydate, while gd_time is
        ' taken from the time part of ReadingDate.
        Assert.Equal("2024010001|【 뇌 CT 】" & vbCrLf & vbCrLf & "출혈 없음|22|박판독|22222|20240105", Report("C3"))
        Assert.Equal("2024010001|1", ChartRow("C3"))
        Assert.Equal("0305 101500 1", Value("SELECT CONCAT_WS(' ', gd_bscode, gd_time, COUNT(*)) FROM gd09"))
        ' Both rows become R, including UNKNOWN, which produces no report.
        Assert.Equal("R R", Value("SELECT GROUP_CONCAT(RESSTATUS SEPARATOR ' ') FROM resresulttab"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM breport"))
    End Sub

    <Fact>
    Public Sub ASecondReadingOfTheSameStudyUpdatesItsReport()
        ' F: hisreadingtab, the doctor's code unknown, so the ordering doctor.
        Clean("F")
        Order("Z1", "C4", 74, "요추 MRI")
        ' Reading doctor 99 is not a doctor code, so the ordering doctor 11 signs.
        Exec("INSERT INTO hisreadingtab (patid, accessno, Reading1, readingdrid, readingdate, readstatus, readstatuspolling) VALUES ('C4', 'Z1', '1차 판독', '99', '20240106', 'N', 'N')")
        Dim run As New PacsReportManagement
        run.Run()
        Assert.Equal("2024010001|【 요추 MRI 】" & vbCrLf & vbCrLf & "1차 판독|11|김처방|11111|20240106", Report("C4"))

        ' A second reading of the same access number updates the existing report rather than
        ' adding one: Reading1 and Reading2 are joined by CRLF and doctor 22 signs. The counts
        ' stay at one breport and one gd09 row.
        Exec("INSERT INTO hisreadingtab (patid, accessno, Reading1, Reading2, readingdrid, readingdate, readstatus, readstatuspolling) VALUES ('C4', 'Z1', '2차 판독', '추가 소견', '22', '20240109', 'N', 'N')")
        run.Run()
        Assert.Equal("2024010001|【 요추 MRI 】" & vbCrLf & vbCrLf & "2차 판독" & vbCrLf & "추가 소견|22|박판독|22222|20240109", Report("C4"))
        Assert.Equal("1 1", Value("SELECT CONCAT_WS(' ', (SELECT COUNT(*) FROM breport), (SELECT COUNT(*) FROM gd09))"))
        Assert.Equal("R R", Value("SELECT GROUP_CONCAT(readstatus SEPARATOR ' ') FROM hisreadingtab"))
    End Sub

    <Fact>
    Public Sub IViewReadingDoctorGivenByCodeOrNameSignsTheReport()
        ' 7: iView_Report, whose DoctorName holds the reading doctor's code or name.
        Clean("7")
        ' iView_Report is not in Clean's list, so it is emptied here.
        Exec("DELETE FROM iView_Report")
        Order("V1", "C6", 76, "경추 X-ray")
        Order("V2", "C7", 77, "요추 X-ray")
        ' V1 gives the doctor by name and V2 by code, and both resolve to 22|박판독.
        Exec("INSERT INTO iView_Report (AccessionNumber, Reading, DoctorName, UpdateDate) VALUES ('V1', '정상', '박판독', '2024-01-08 10:00:00'), ('V2', '정상', '22', '2024-01-08 11:00:00')")
        Call New PacsReportManagement().Run()
        Assert.Equal({"22|박판독", "22|박판독"}, {"C6", "C7"}.Select(Function(c) Value("SELECT CONCAT_WS('|', bre_pandokjinchal, bre_docname) FROM breport WHERE bre_chart = @p0", c)))
    End Sub

    <Fact>
    Public Sub VendorsOnAnMssqlServerStopWhenItCannotBeReached()
        Clean("1")
        Order("R1", "C5", 75, "흉부 X-ray")
        Exec("INSERT INTO resresulttab (AccessNumber, patientid, RESSTATUS, Opinion1) VALUES ('R1', 'C5', 'N', '?')")
        ' Both runs, with no server given and with an unreachable one, import nothing. setupRead
        ' then restores WSREC from the stored setup.
        For Each nursePrt In {"", "127.0.0.1,sa"}
            WSREC.NursePrt = nursePrt
            WSREC.VitalPrt = "pw"
            Call New PacsReportManagement().Run()
        Next
        setupRead()
        ' The row stays N, no breport exists, and the chart row's two fields are both empty,
        ' giving "0 |".
        Assert.Equal("N", Value("SELECT RESSTATUS FROM resresulttab"))
        Assert.Equal("0 |", Value("SELECT CONCAT_WS(' ', COUNT(*), (SELECT CONCAT_WS('|', ch_submyung, ch_savechk) FROM " & Ch & ")) FROM breport"))
    End Sub
End Class
