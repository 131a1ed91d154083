' Runs a form's recurring background work, mainly through a timer handler that reconnects the
' local MySQL connection when it is closed and then fires groups of jobs. Each group is gated by
' TickRoutine.Instance.Term, and most jobs go through Cont or through classes loaded by name from
' DLLs. Helpers register this machine's IP, MAC, Windows and framework versions in the computer
' table, copy a unit flag from an ODBC source into baselist, and find a doctor code for a date.
' The SMS path reads pending brsmslist rows and pushes each one first to a MySQL server and then
' to a SQL Server. Each stage has its own done flag, so a later pass picks up where a failure
' stopped. Several jobs compare a setup value with COMNAME so that they run on one chosen computer
' only.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports ConvenientLib
Imports galvaVo.Controllers
Imports pelnodexModCommon
Imports galvaVo.Libs


Partial Public Class frmClickDemon


    ''' <summary>
    ''' Reads cs_etc15 over the given ODBC connection for the cs row with gubun 001 and code
    ''' WKSREC(1).Yoyangno, then writes it as "1" or "0" into the baselist row keyed 999/999.
    ''' Returns without doing anything when the ODBC connection is Nothing or not open.
    ''' </summary>
    Public Sub ProgramJungjiCheck(Con As Odbc.OdbcConnection)
        ''유니트 사용여부
        Dim strQuery As String
        Dim tmpRs As DataTable
        Dim vUnit As String

        If Con Is Nothing Then Exit Sub
        If Con.State <> ConnectionState.Open Then Exit Sub

        strQuery = " SELECT cs_etc15 FROM cs "
        strQuery = strQuery & " WHERE cs_gubun = '001' "
        strQuery = strQuery & " AND cs_code = '" & WKSREC(1).Yoyangno & "' "

        tmpRs = ODBC_SELECT(Con, strQuery, "cpm")

        ' When no cs row matches, baselist is left as it was.
        If tmpRs.Rows.Count > 0 Then
            vUnit = Trim(tmpRs.Rows(0).Item("cs_etc15") & "")
            ' Any value other than "1" becomes "0". A NULL column turns into "" through the & ""
            ' concatenation, so " 1 " trims to "1", while "Y" or an empty value gives "0".
            If vUnit = "1" Then
                vUnit = "1"
            Else
                vUnit = "0"
            End If

            strQuery = " REPLACE baselist SET "
            strQuery = (strQuery & " bl_gubun = '999', ")
            strQuery = (strQuery & " bl_code = '999', ")
            strQuery = (strQuery & " bl_myung = '" & vUnit & "' ")

            ' The value is read through the ODBC connection passed in, but it is written through
            ' myCon.
            My_EXECUTE(myCon, strQuery, WSREC.DBDir)
        End If

        tmpRs.Dispose()
        tmpRs = Nothing
    End Sub

    ''' <summary>
    ''' Returns the doctor_code of a doctor with kwamok 16 who is active on Ymd, or "" when none is.
    ''' Active means starting on or before Ymd and either having no jungji value or having a jungji
    ''' on or after Ymd. All comparisons are string comparisons, so Ymd must use the same
    ''' fixed-width digit format as the stored values.
    ''' </summary>
    Private Function PandokJinchalSeek(Ymd As String) As String
        ''판독의
        '판독의 코드 찾는다.
        Dim tmpRs As DataTable
        Dim strQuery As String

        strQuery = " SELECT doctor_code FROM doctor "
        strQuery = strQuery & vbLf & " WHERE doctor_kwamok = '16'  "
        strQuery = strQuery & vbLf & " AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ymd & "' ) "
        strQuery = strQuery & vbLf & " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ymd & "' AND doctor_jungji >= '" & Ymd & "' )) "
        ' The first row is the smallest doctor_code among the matches, and among that doctor's
        ' rows, the one with the latest doctor_ymd.
        strQuery = strQuery & vbLf & " ORDER BY doctor_code ASC, doctor_ymd DESC "

        tmpRs = My_SELECT(myCon, strQuery, "")

        If tmpRs.Rows.Count = 0 Then
            PandokJinchalSeek = ""
        Else
            PandokJinchalSeek = Trim(tmpRs.Rows(0).Item("doctor_code") & "")
        End If

        tmpRs = Nothing
    End Function

    ''' <summary>
    ''' Inserts this machine's row keyed by COMNAME, or updates its IP, MAC and version columns when
    ''' any of them differ from the current values. Always returns True. It runs from the first-load
    ''' block of the timer.
    ''' </summary>
    Private Function ComputerAdd() As Boolean
        Dim tmpRs As DataTable
        Dim strSql As String
        Dim strQuery As String
        Dim vMAC As String
        Dim vversion As String
        Dim vFrame As String

        Dim buildVersion As String = ""
        Dim versionName As String = ""

        TableExist(myCon, "", WSREC.DBDir, "computer", True)

        ''MAC
        vMAC = ""
        ' With a blank comIP no MAC is looked up, so an empty MAC is stored.
        If Trim(comIP) <> "" Then vMAC = getMACAddressFromIP(comIP)

        ''윈도우버전 and 빌드버전 and 버전명
        vversion = getWindowsVersionDetail("", "", buildVersion, versionName)

        '' framework 버전
        vFrame = CsWindow.FrameWork.GetVersionText(True)

        ''컴퓨터
        '컴퓨터 정보 있는지 확인
        strSql = " SELECT computer_name, computer_ip, computer_etc2, computer_winversion, computer_framework, computer_buildversion, computer_versionname FROM computer "
        strSql = strSql & vbLf & " WHERE computer_name = '" & COMNAME & "' "

        tmpRs = My_SELECT(myCon, strSql, "")

        ' A new row gets bigo '99', a creation timestamp in etc1, and empty uname, port and etc3.
        ' The update branch never changes these columns.
        If tmpRs.Rows.Count = 0 Then
            strQuery = " REPLACE INTO computer "
            strQuery = strQuery & vbCrLf & " ( computer_name, computer_uname, computer_bigo, computer_ip, computer_port, computer_etc1, computer_etc2, computer_etc3, computer_winversion, computer_framework, computer_buildversion, "
            strQuery = strQuery & " computer_versionname ) "
            strQuery = strQuery & vbCrLf & " VALUES ( "
            strQuery = strQuery & vbCrLf & " '" & COMNAME & "', '', '99', '" & comIP & "', '', DATE_FORMAT(now(), '%Y-%m-%d %H:%i:%s'), '" & vMAC & "', '', '" & vversion & "', '" & vFrame & "', '" & buildVersion & "', '" & versionName & "' ) "

            My_EXECUTE(myCon, strQuery, "")
        Else
            ' An empty stored IP, MAC, winversion or framework forces an update even when the
            ' current value is also empty. For example, with no comIP the row is rewritten on
            ' every call. Buildversion and versionname cause an update only when they differ.
            If Trim(tmpRs.Rows(0).Item("computer_ip") & "") = "" Or
               Trim(tmpRs.Rows(0).Item("computer_ip") & "") <> Trim(comIP) Or
               Trim(tmpRs.Rows(0).Item("computer_etc2") & "") = "" Or
               Trim(tmpRs.Rows(0).Item("computer_etc2") & "") <> Trim(vMAC) Or
               Trim(tmpRs.Rows(0).Item("computer_winversion") & "") = "" Or
               Trim(tmpRs.Rows(0).Item("computer_winversion") & "") <> Trim(vversion) Or
               Trim(tmpRs.Rows(0).Item("computer_framework") & "") = "" Or
               Trim(tmpRs.Rows(0).Item("computer_framework") & "") <> Trim(vFrame) Or
               Trim(tmpRs.Rows(0).Item("computer_buildversion") & "") <> Trim(buildVersion) Or
               Trim(tmpRs.Rows(0).Item("computer_versionname") & "") <> Trim(versionName) Then

                strSql = " UPDATE computer SET "
                strSql = strSql & vbCrLf & " computer_ip = '" & comIP & "', "
                strSql = strSql & vbCrLf & " computer_etc2 = '" & vMAC & "',  "
                strSql = strSql & vbCrLf & " computer_winversion = '" & vversion & "', "
                strSql = strSql & vbCrLf & " computer_framework = '" & vFrame & "', "
                strSql = strSql & vbCrLf & " computer_buildversion = '" & buildVersion & "', "
                strSql = strSql & vbCrLf & " computer_versionname = '" & versionName & "' "
                strSql = strSql & vbCrLf & " WHERE computer_name = '" & COMNAME & "' "

                My_EXECUTE(myCon, strSql, "")

            End If
        End If

        tmpRs = Nothing

        Return True

    End Function

    Private Sub tmrDemon_Tick(sender As Object, e As EventArgs) Handles tmrDemon.Tick
        ' A failing statement is skipped and the pass goes on, so the timer still gets re-enabled
        ' at the end even when a job throws.
        On Error Resume Next

        If Me.IsDisposed = True Then
            Exit Sub
        End If

        ' The timer is stopped for the whole pass so a slow tick cannot start again on top of
        ' itself. Every exit path has to turn it back on.
        tmrDemon.Enabled = False

        'DB 연결 여부 확인
        If myCon.State <> ConnectionState.Open Then dbLoad(Application.StartupPath & "\", myCon, True)
        ' If the reload failed, the pass ends here, so AddTick is not called for it.
        If myCon.State <> ConnectionState.Open Then
            tmrDemon.Enabled = True
            Exit Sub
        End If

        setupRead()
        Cont.SetUserId()

        ' Each block runs when Term reports that its interval is due. The numbers follow the
        ' nearby labels: 600 under the 10-minute label, 10800 under the 3-hour one and 3600 under
        ' the 1-hour one.
        If TickRoutine.Instance.Term(3, True) Then
            Cont.TtsVoiceSpeak()
            Cont.신장계혈압계연동()
        End If


        ''10분마다
        If TickRoutine.Instance.Term(600, True) Then
            Cont.UpdateGongjiCom()
            Cont.Backup(BackupType.PROCESS)
            Cont.CertificationDistribution()
            Cont.AlterTables()
        End If

        ' This is a separate Term call with the same arguments as the earlier 600-second block.
        If TickRoutine.Instance.Term(600, True) Then '그외의 삭제
            Cont.Backup(BackupType.SEND_LOG)
        End If

        ''10초마다
        If TickRoutine.Instance.Term(10, True) Then
            Cont.SendMessageToPreviousVersionComputer()
            Cont.ShowComputerMessage()

            Cont.ShowAlertAddOrder()

            ''vitalsigns to input
            Cont.OpticDataToInput()
        End If


        If TickRoutine.Instance.Term(20, True) Then
            Cont.AutoUpdate()
            Cont.UpdatePacsReports()
            ' Runs only on the computer whose name matches Setup141, compared after trimming and
            ' upper-casing both values.
            If UCase(Trim(WSREC.Setup141)) = UCase(Trim(COMNAME)) Then     ' 9809 컴퓨터에서만 할수 있도록 한다...
                NoticeSave()
                JaboEDISetting()
            End If
        End If

        ''30초마다
        If TickRoutine.Instance.Term(30, True) Then
            Cont.LoadClickSocketDaemon()
            If BaseListData.KHealth.사용여부 Then
                Cont.SendKHealthData()
            End If
        End If

        ''10분마다
        If UCase(WSREC.Setup64) <> "Y" Then    '병원여부
            If TickRoutine.Instance.Term(600, False) Then
                If UCase(Trim(WSREC.Setup180)) = "Y" Then
                    HIRABROKERSetting(True)
                End If
            End If
            If TickRoutine.Instance.Term(20, True) Then
                durBackGroundCheck()
            End If
        End If

        ''10분마다
        If TickRoutine.Instance.Term(600, True) Then
            computerUpdate()
            If UCase(Trim(WSREC.Setup141)) = UCase(Trim(COMNAME)) Then
                grSetupSend()
                clientComputerUpdate()
            End If
        End If

        If TickRoutine.Instance.Term(600, False) Then
            MediHomeServerChk()
            PDSModuleInstallCheck()
        End If

        ''3시간마다
        If TickRoutine.Instance.Term(10800, True) Then
            If UCase(Trim(WSREC.Setup141)) = UCase(Trim(COMNAME)) Then
                Call DllReflection("cspKicho.dll", "clsKicho").drugAutoUpdate()
                PostMedihomeData()
            End If
        End If

        If TickRoutine.Instance.Term(3600, True) Then '1시간마다
            ' All three conditions must hold, including that this computer's name matches
            ' Setup217.
            If UCase(WSREC.Setup122) = "Y" And UCase(WSREC.Setup216) = "Y" And UCase(Trim(WSREC.Setup217)) = UCase(Trim(COMNAME)) Then
                Call bohunDataSampling()
            End If
        End If


        '(53) SMS자동발송...
        If Strings.Left(WSREC.Setup219, 1) = "2" And Mid(WSREC.Setup219, 3, 1) = "Y" And UCase(Trim(WSREC.Setup141)) = UCase(Trim(COMNAME)) Then
            If TickRoutine.Instance.Term(15, True) Then
                Call SMSAutoSend()  ' SMS 파일 만들기 SMSSave_Close --> SMSDemon_Tick --> SMSAutoSend --> SMSSave_Close    
            End If

            If TickRoutine.Instance.Term(2, True) Then  ' 2초마다
                Call SMSSendData() ' SMS 자동 발송 로직
            End If
        End If

        ' The first-load work comes after all the interval jobs of the same pass, so those jobs
        ' run once before ComputerAdd and EmergencyTimer creation.
        If TickRoutine.Instance.OnlyFirstLoading() Then
            ComputerAdd()
            Call SuClientUpLoad()
            emergencyTimer = New EmergencyTimer()
            DllRef("cspConsultExport.dll", "Main").Initialize()
        End If

        ' Called once per pass that reached this point. Passes that ended early because the
        ' database could not be reopened do not call it.
        TickRoutine.Instance.AddTick()
        tmrDemon.Enabled = True
        On Error GoTo 0
    End Sub


    Private Function bohunDataSampling() As Boolean
        Return DllReflection("cspBohunDataSampling.dll", "clsBohunDataSampling").bohunDataSampling(Nothing)
    End Function

    ''' <summary>
    ''' Creates the three COM objects, hands them with COMNAME to a sender in a DLL-loaded class,
    ''' then passes them to HIRADURClose. Any exception is swallowed, so if creation fails or the
    ''' COM classes are not registered, the check is simply skipped for that pass.
    ''' </summary>
    Private Sub durBackGroundCheck()

        Dim durClient As Object
        Dim durPres As Object
        Dim durRltSet As Object

        Try
            HIRADURCreate(durClient, durPres, durRltSet)
            Call DllReflection("cspHiraDUREngine.dll", "clsHiraDUREngine").HIRADURBackGroundSend(durClient, durPres, durRltSet, COMNAME)
            HIRADURClose(durClient, durPres, durRltSet)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates the objects by ProgID through late binding and returns them to the caller through
    ''' the ByRef parameters.
    ''' </summary>
    Public Sub HIRADURCreate(ByRef durClient As Object, ByRef durPres As Object, ByRef durRltSet As Object)

        durClient = CreateObject("HiraDur.Client")
        durPres = CreateObject("HiraDur.Prescription")
        durRltSet = CreateObject("HiraDur.ResultSet")

    End Sub

    Public Sub HIRADURClose(durClient As Object, durPres As Object, durRltSet As Object)

        If durRltSet Is Nothing = False Then durRltSet = Nothing
        If durPres Is Nothing = False Then durPres = Nothing
        If durClient Is Nothing = False Then durClient = Nothing

    End Sub

    ''' <summary>
    ''' Waits Term seconds in a loop that calls DoEvents, so the UI and other event handlers,
    ''' including timer ticks, keep running during the wait. A fractional Term such as 0.5 waits
    ''' half a second, and a negative Term leaves at the first check.
    ''' </summary>
    Public Sub mySleep(Term As Single)

        Dim wt As Date

        wt = Date.Now.AddSeconds(Term)
        Do
            If wt < Date.Now Then
                Exit Do
            End If
            System.Windows.Forms.Application.DoEvents()
        Loop

    End Sub


    Private Sub SMSSendData()
        Dim svCon As New MySqlConnection
        Dim sqlCon As New SqlConnection
        Dim tmpRS As DataTable
        Dim tmpSql As String
        Dim tmpSql2 As String
        Dim smsAuto As Double

        ' Setup222 is expected as "server,id". Fewer than two parts shows a message and stops, and
        ' any parts after the second are ignored.
        Dim tmpArr() As String = Split(WSREC.Setup222, ",")
        If UBound(tmpArr) < 1 Then
            Msg("SMS관련 설정(ServerSetup 159번)을 확인하세요", MessageBoxButtons.OK, 1, "")
            Exit Sub
        End If

        Dim tmpSvr As String = tmpArr(0) ''Server
        Dim tmpUser As String = tmpArr(1) ''Id

        ' If svCon cannot be opened, the pass ends before SQL Server is tried. If SQL Server then
        ' fails, svCon is closed before leaving.
        If Server2Con(svCon) = False Then
            svCon = Nothing
            Exit Sub
        End If

        If MSSQLConnection2(sqlCon, WSREC.Setup220, Trim(WSREC.Setup221), tmpSvr, tmpUser) = False Then
            sqlCon = Nothing
            svCon.Close()
            Exit Sub
        End If

        TableExist(myCon, "", WSREC.DBDir, "brsmslist", True)

        ' Selects rows still pending at either stage, including rows whose click stage is done and
        ' whose center stage is not.
        tmpSql = " SELECT * FROM brsmslist " & vbCrLf & "            WHERE (sms_click ='N' OR sms_center ='N') "

        tmpRS = My_SELECT(myCon, tmpSql, "")

        If tmpRS.Rows.Count > 0 Then
            For Each rRow As DataRow In tmpRS.Rows
                ' sms_auto is the key both updates use to mark this row.
                smsAuto = rRow("sms_auto")

                ' Each flag is set as soon as its own send succeeds. If the center send fails,
                ' sms_click stays 'Y', the row is picked up again next pass, and SMSSend_Click
                ' returns True without sending again, so only the center send is retried.
                If SMSSend_Click(rRow, svCon) = True Then
                    tmpSql2 = "UPDATE brsmslist SET "
                    tmpSql2 = tmpSql2 & vbCrLf & " sms_click ='Y' "
                    tmpSql2 = tmpSql2 & vbCrLf & " WHERE sms_auto = " & smsAuto & " "

                    My_EXECUTE(myCon, tmpSql2, "")
                    ' A row's center send is tried once its click send has succeeded, in this
                    ' pass or an earlier one.
                    If SMSSend_Center(rRow, sqlCon) = True Then
                        tmpSql2 = "UPDATE brsmslist SET "
                        tmpSql2 = tmpSql2 & vbCrLf & " sms_center ='Y' "
                        tmpSql2 = tmpSql2 & vbCrLf & " WHERE sms_auto = " & smsAuto & " "

                        My_EXECUTE(myCon, tmpSql2, "")
                    End If
                End If


            Next
        End If
        tmpRS = Nothing

        If sqlCon.State = ConnectionState.Open Then sqlCon.Close()

        sqlCon = Nothing

        If svCon.State = ConnectionState.Open Then svCon.Close()

        svCon = Nothing

    End Sub

    ''' <summary>
    ''' When the row's click flag is "N", inserts a copy into cpm.smslist over svCon using
    ''' parameters, taking the business fields from the WKSREC entry chosen by sms_saup. Any
    ''' exception, including a NULL sms_saup that cannot be assigned to a String, returns False.
    ''' </summary>
    Private Function SMSSend_Click(dR As DataRow, svCon As MySqlConnection) As Boolean
        ' 클라이언트 초진, 재진 소견서 보낸다.
        Dim strSQL As String
        Dim smsSaup As String
        Dim branchNo As String


        Try
            ' Everything from the fifth character of Setup219 onward. A shorter setting gives "".
            branchNo = Mid(WSREC.Setup219, 5)

            If UCase(Trim(dR("sms_click") & "")) = "N" Then
                smsSaup = dR("sms_saup")
                ' A non-numeric sms_saup falls back to "01", which selects WKSREC(1). For example,
                ' "03" selects WKSREC(3).
                If IsNumeric(smsSaup) = False Then smsSaup = "01"

                With WKSREC(CInt(Val(smsSaup)))
                    strSQL = " REPLACE INTO smslist ( " &
                                     "sms_saupno, sms_daepyo, sms_sangho, sms_yoyangno, sms_branchno," &
                                     vbCrLf & " sms_sendymd, sms_reserve, sms_chart, sms_name, sms_hptel, sms_dup, sms_msg, " &
                                     vbCrLf & "  sms_regymd, sms_sender, sms_sendtel )"

                    strSQL = strSQL & vbCrLf & " VALUES ( " &
                                             "@saupno, @daepyo, @sangho, " &
                                             vbCrLf & "@yoyangno, @branchno, @sendymd, @reserve, " &
                                             vbCrLf & "@chart, @name, @hptel, @dup, @msg, "

                    ' sms_regymd comes from the server clock in the format yyyyMMddHHmmss, not
                    ' from the client.
                    strSQL = strSQL & vbCrLf & " DATE_FORMAT(now(),'%Y%m%d%H%i%s'), @sender, @sendtel )"

                    ' The change of database stays on svCon, so later rows in the same pass find
                    ' it already set to cpm.
                    If svCon.Database <> "cpm" Then svCon.ChangeDatabase("cpm")

                    Using cmd As New MySqlCommand(strSQL, svCon)
                        cmd.Parameters.AddWithValue("@saupno", .SaupNo)
                        cmd.Parameters.AddWithValue("@daepyo", .Daepyo)
                        cmd.Parameters.AddWithValue("@sangho", .SangHo)
                        cmd.Parameters.AddWithValue("@yoyangno", .Yoyangno)
                        cmd.Parameters.AddWithValue("@branchno", branchNo)
                        cmd.Parameters.AddWithValue("@sendymd", GetStr(dR("sms_sendymd") & "", 0))
                        cmd.Parameters.AddWithValue("@reserve", GetStr(dR("sms_reserve") & "", 0))
                        cmd.Parameters.AddWithValue("@chart", Trim(dR("sms_chart") & ""))
                        cmd.Parameters.AddWithValue("@name", GetStr(dR("sms_name") & "", 0))
                        cmd.Parameters.AddWithValue("@hptel", GetStr(dR("sms_hptel") & "", 0))
                        ' sms_dup is passed as it stands, without GetStr, unlike the other text
                        ' columns.
                        cmd.Parameters.AddWithValue("@dup", dR("sms_dup"))
                        cmd.Parameters.AddWithValue("@msg", GetStr(dR("sms_msg") & "", 0))
                        cmd.Parameters.AddWithValue("@sender", GetStr(dR("sms_sender") & "", 0))
                        cmd.Parameters.AddWithValue("@sendtel", GetStr(dR("sms_sendtel") & "", 0))
                        cmd.ExecuteNonQuery()
                    End Using
                    Return True
                End With
            Else
                ' Sent to the click server in an earlier pass: the click step is done.
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class
