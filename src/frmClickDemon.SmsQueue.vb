' Queues SMS messages in brsmslist for patients who have a reservation, or who visited, on a given
' date, and also sets up the HIRA DUR broker configuration and starts the MediHome process.
' SeekOfYeyak and SeekOfTewon select patients and keep only 10- or 11-digit numbers with a mobile
' prefix, and under Setup137 only patients with a piinformation record. Each kept patient goes to
' SMSAdd. SMSAdd skips patients already queued for the same setting and date, and MsgSlice fills
' in the template and cuts it into parts of at most 80 HLen units. Every part is inserted under
' one shared sms_num. All queries run on the shared myCon connection, and all settings come from
' WSREC and WKSREC.
Imports MySql.Data.MySqlClient
Imports pelnodexVarSetup
Imports pelnodexModCommon.modCommon
Partial Public Class frmClickDemon

#Region "================================================ Yeyak Seek 먼저 실행 ================================================"
    ''' <summary>
    ''' Ymd is the reservation date as stored in yk_ykymd or endo_ykymd, and it also becomes the
    ''' sms_etc2 duplicate key in SMSAdd.
    ''' </summary>
    Private Sub SeekOfYeyak(ByVal saR As SMSAutoRecord, Ymd As String)
        Dim IsFirst As Boolean = False
        Dim sSql As String

GetFirst:
        ' Jogun1 "06" reads endoscopy reservations from endo instead of yk. The reason code is
        ' then fixed as '3' in the SELECT.
        If saR.Jogun1 = "06" Then
            IsFirst = True
            ' The endo table has no reason column; an endoscopy reservation is reason 3 (내시경/초음파예약).
            sSql = " SELECT DISTINCT wj_chart, wj_suname, endo_ykymd AS ykymd, endo_yktime AS yktime, wj_hptel, '3' AS yk_gubun, " & Decryptsql("wj_jumin") & "as wjjumin, wj_enctype FROM endo, wj "
            sSql += vbLf & " WHERE endo_chart = wj_chart "
            sSql += vbLf & " AND endo_ykymd = '" & MySqlHelper.EscapeString(Ymd & "") & "' "
        Else
            IsFirst = False
            sSql = " SELECT DISTINCT wj_chart, wj_suname, yk_ykymd AS ykymd, yk_yktime AS yktime, wj_hptel, yk_gubun, " & Decryptsql("wj_jumin") & "as wjjumin, wj_enctype FROM yk, wj "
            sSql += vbLf & " WHERE yk_chart = wj_chart "
            sSql += vbLf & " AND yk_ykymd = '" & MySqlHelper.EscapeString(Ymd & "") & "' "
            Select Case Val(saR.Jogun1)
                Case "1", "2", "3", "4", "5", "6"
                    sSql += vbLf & " AND yk_sayugubun = '" & Val(saR.Jogun1) & "' "
                Case "7"
                    sSql += vbLf & " AND yk_sayugubun < '1' "
            End Select
        End If

        Dim dt As DataTable = My_SELECT(myCon, sSql)
        Dim sHptel As String, sSuname As String, sChart As String, sTelPrefix As String, sTelMiddle As String, sTelLast As String, sYeyakDateTime As String
        Dim sYmd As String, sTime As String, sGubun As String, sResMsg As String, sJumin As String
        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                sChart = Trim(dr.Item("wj_chart") & "")
                sHptel = NumericSeek(Trim(dr.Item("wj_hptel") & ""))
                sSuname = Trim(dr.Item("wj_suname") & "")
                sYmd = Replace(Trim(dr.Item("Ykymd") & ""), "-", "")
                sTime = Replace(Trim(dr.Item("YkTime") & ""), ":", "")
                sGubun = Trim(dr.Item("yk_gubun") & "")
                sJumin = DecryptValue(Trim(dr.Item("wjjumin") & ""), Trim(dr.Item("wj_enctype") & ""))
                ' With Setup137 = "Y", patients whose decrypted jumin has no piinformation row are
                ' not messaged.
                If UCase(WSREC.Setup137) = "Y" Then
                    If PersonInformationCheck(sJumin) = False Then Continue For
                End If
                ' Numbers that are not exactly 10 or 11 numeric characters are skipped. A 10-digit
                ' number splits 3-3-4 and an 11-digit number splits 3-4-4.
                If Trim(sHptel) = "" Or
                    Len(sHptel) < 10 Or Len(sHptel) > 11 Or
                    IsNumeric(sHptel) = False Then
                    Continue For
                ElseIf Len(sHptel) = 10 Then
                    sTelPrefix = Microsoft.VisualBasic.Left(sHptel, 3)
                    sTelMiddle = Mid(sHptel, 4, 3)
                    sTelLast = Mid(sHptel, 7, 4)
                    ' CInt drops leading zeros in the middle group: "0100123456" becomes
                    ' "010-123-456"? No, the middle "012" becomes 12, giving "010-12-3456".
                    sHptel = sTelPrefix & "-" & CInt(sTelMiddle) & "-" & sTelLast
                Else
                    ' 11-digit case: "01012345678" gives prefix "010", middle "1234" and last
                    ' "5678", so the result is "010-1234-5678".
                    sTelPrefix = Microsoft.VisualBasic.Left(sHptel, 3)
                    sTelMiddle = Mid(sHptel, 4, 4)
                    sTelLast = Mid(sHptel, 8, 4)
                    sHptel = sTelPrefix & "-" & CInt(sTelMiddle) & "-" & sTelLast
                End If

                ' The yyyyMMdd digits and the first four time digits are placed into Korean date
                ' and time text by digit position. For example, time "0930" becomes Val 930, which
                ' formats as "09시 30분".
                sYeyakDateTime = Format(Val(sYmd), "0000년 00월 00일") & " " & Format(Val(Microsoft.VisualBasic.Left(sTime, 4)), "00시 00분")
                sResMsg = YeyakSayuGubunSeek(sGubun)
                ' The prefix is read from the formatted number, so only the listed mobile prefixes
                ' are queued. All other numbers are dropped silently.
                Select Case Microsoft.VisualBasic.Left(sHptel, 3)
                    Case "010", "011", "016", "017", "018", "019"
                        ' The date text fills [멘트1] and the reason name fills [멘트2] in the message
                        ' template.
                        Call SMSAdd(saR, sChart, sSuname, sHptel, Ymd, sYeyakDateTime, sResMsg)
                    Case Else
                End Select
            Next
        End If
        dt = Nothing
        If IsFirst = True And Val(saR.Jogun1) = 0 Then
            IsFirst = False
            GoTo GetFirst
        End If
    End Sub
#End Region

#Region "================================================ 내원예약 이후 실행 ================================================"

    ''' <summary>
    ''' Selects patients with an it row of it_gubun '2' on Ymd and queues one message each, with no
    ''' [멘트] values.
    ''' </summary>
    Private Sub SeekOfTewon(ByVal saR As SMSAutoRecord, Ymd As String)
        Dim sSql As String
        sSql = " SELECT wj_chart, wj_suname, wj_hptel, " & Decryptsql("wj_jumin", "wj_jumin") & ", wj_enctype FROM it, wj "
        sSql += vbLf & " WHERE it_chart = wj_chart "
        sSql += vbLf & " AND it_gubun = '2' "
        sSql += vbLf & " AND it_teymd = '" & MySqlHelper.EscapeString(Ymd & "") & "' "

        Dim dt As DataTable = My_SELECT(myCon, sSql)
        If dt.Rows.Count = 0 Then
            dt = Nothing : Exit Sub
        End If
        Dim sHptel As String, sSuname As String, sChart As String, sTelPrefix As String, sTelMiddle As String, sTelLast As String
        Dim sJumin As String
        For Each dr As DataRow In dt.Rows
            sChart = Trim(dr.Item("wj_chart") & "")
            sHptel = NumericSeek(Trim(dr.Item("wj_hptel") & ""))
            sSuname = Trim(dr.Item("wj_suname") & "")
            ' The decrypted jumin is read from the alias that Decryptsql is given as its second
            ' argument.
            sJumin = DecryptValue(Trim(dr.Item("wj_jumin") & ""), Trim(dr.Item("wj_enctype") & ""))

            If UCase(WSREC.Setup137) = "Y" Then
                If PersonInformationCheck(sJumin) = False Then Continue For
            End If

            If Trim(sHptel) = "" Or
                Len(sHptel) < 10 Or Len(sHptel) > 11 Or
                IsNumeric(sHptel) = False Then
                Continue For
            ElseIf Len(sHptel) = 10 Then
                sTelPrefix = Microsoft.VisualBasic.Left(sHptel, 3)
                sTelMiddle = Mid(sHptel, 4, 3)
                sTelLast = Mid(sHptel, 7, 4)
                sHptel = sTelPrefix & "-" & CInt(sTelMiddle) & "-" & sTelLast
            Else
                sTelPrefix = Microsoft.VisualBasic.Left(sHptel, 3)
                sTelMiddle = Mid(sHptel, 4, 4)
                sTelLast = Mid(sHptel, 8, 4)
                sHptel = sTelPrefix & "-" & CInt(sTelMiddle) & "-" & sTelLast
            End If

            Select Case Microsoft.VisualBasic.Left(sHptel, 3)
                Case "010", "011", "016", "017", "018", "019"
                    Call SMSAdd(saR, sChart, sSuname, sHptel, Ymd)
                Case Else
            End Select
        Next
        dt = Nothing
    End Sub
#End Region


    ''' <summary>
    ''' Maps reason codes 1 to 5 to Korean reason names. Any other code leaves the result at
    ''' Nothing, the String default.
    ''' </summary>
    Private Function YeyakSayuGubunSeek(ByVal SayuGubun As String) As String
        Select Case Trim(SayuGubun)
            Case "1"
                YeyakSayuGubunSeek = "진료예약"
            Case "2"
                YeyakSayuGubunSeek = "수술예약"
            Case "3"
                YeyakSayuGubunSeek = "내시경/초음파예약"
            Case "4"
                YeyakSayuGubunSeek = "예방접종예약"
            Case "5"
                YeyakSayuGubunSeek = "검진예약"
        End Select

    End Function

    ''' <summary>
    ''' Returns True when a jr_weibgu '2' row exists for the chart on Ymd. Rows are read from a
    ''' monthly table named from the base directory, Saup, ".jr" and the first six characters of Ymd
    ''' (yyyyMM).
    ''' </summary>
    Private Function JinryoSeek(ByVal saR As SMSAutoRecord, ByVal Chart As String, Ymd As String) As Boolean
        Dim dt As DataTable, sJinDir As String, sSql As String
        If UCase(saR.Hanbang) = "Y" Then
            sJinDir = WSREC.MisDir & saR.Saup & ".jr" & Microsoft.VisualBasic.Left(Ymd, 6)
        Else
            sJinDir = WSREC.JinryoDir & saR.Saup & ".jr" & Microsoft.VisualBasic.Left(Ymd, 6)
        End If

        ' Errors raised while building or running the query are suppressed, so the result can stay
        ' at its default of False.
        On Error Resume Next
        sSql = " SELECT jr_time FROM " & sJinDir & " "
        sSql += vbLf & " WHERE jr_weibgu = '2'"
        sSql += vbLf & " AND jr_chart = '" & MySqlHelper.EscapeString(Chart & "") & "' "
        sSql += vbLf & " AND jr_ymd = '" & MySqlHelper.EscapeString(Ymd & "") & "' "
        dt = My_SELECT(myCon, sSql)
        If dt.Rows.Count = 0 Then
            JinryoSeek = False
        Else
            JinryoSeek = True
        End If
        dt = Nothing
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' ifnull turns an empty brsmslist into '' so the result falls back to 1. Otherwise it is the
    ''' current maximum plus one, so a maximum of 41 gives 42.
    ''' </summary>
    Private Function FindMaxnum() As Double
        Dim sSql As String = " SELECT ifnull(Max(sms_num),'') AS num FROM brsmslist "
        Dim dt As DataTable
        dt = My_SELECT(myCon, sSql)
        If dt.Rows.Count = 0 Then
            FindMaxnum = 1
        Else
            If Trim(dt.Rows(0).Item("Num") & "") <> "" Then
                FindMaxnum = dt.Rows(0).Item("Num") + 1
            Else
                FindMaxnum = 1
            End If
        End If
        dt = Nothing
    End Function

    Private Sub SMSAdd(ByVal saR As SMSAutoRecord, ByVal Chart As String, ByVal Suname As String, ByVal HpPhone As String, ByVal Ymd As String, Optional ByVal Ment1 As String = "", Optional ByVal Ment2 As String = "")
        If smsListExist(saR, Chart, Ymd) = True Then Exit Sub
        Dim tMsg() As String = Nothing
        '환자이름 replace 처리
        ReDim Preserve tMsg(0)
        Call MsgSlice(tMsg, saR.Msg, Suname, saR.sender, Ment1, Ment2)

        ' All parts of one message share this sms_num. The part index l is stored in sms_dup so
        ' the parts can be put back in order.
        Dim imax As Double = FindMaxnum()
        Dim l As Integer
        Dim tRegYmd As String, tMsgText As String, sSql As String
        For l = 1 To UBound(tMsg)
            tMsgText = GetStr(tMsg(l), 0)
            ' The same timestamp is written to both sms_sendymd and sms_regymd.
            tRegYmd = Format(Now, "yyyyMMddHHmmss")
            sSql = " INSERT INTO brsmslist ( sms_auto, sms_saup, sms_num, sms_jogun, sms_jogun1, sms_sendymd, sms_reserve, sms_chart, sms_name, "
            sSql += vbCrLf & " sms_hptel, sms_dup, sms_msg, sms_regymd, sms_sender, sms_sendtel , sms_click, sms_Center, sms_etc1, sms_etc2 ) "
            sSql += vbCrLf & " VALUES ( NULL, '" & MySqlHelper.EscapeString(saR.Saup & "") & "', " & imax & ", '" & GetStr(saR.Jogun, 0) & "', '" & GetStr(saR.Jogun1, 0) & "', '" & tRegYmd & "', '1', "
            sSql += vbCrLf & " '" & MySqlHelper.EscapeString(Chart & "") & "', '" & GetStr(Suname, 0) & "', '" & GetStr(HpPhone, 0) & "', " & l & ", '" & MySqlHelper.EscapeString(tMsgText) & "', '" & tRegYmd & "', '" & GetStr(saR.sender, 0) & "', "
            ' sms_etc1 '1' and sms_etc2 Ymd must stay in step with the filter in smsListExist, or
            ' duplicates will no longer be detected.
            sSql += vbCrLf & " '" & GetStr(saR.sendTel, 0) & "', 'N', 'N', '" & "1" & "', '" & MySqlHelper.EscapeString(Ymd & "") & "' ) "
            Call My_EXECUTE(myCon, sSql)
        Next
    End Sub

    ''' <summary>
    ''' Any matching row counts as already queued, whatever its send state.
    ''' </summary>
    Private Function smsListExist(ByVal saR As SMSAutoRecord, ByVal Chart As String, Ymd As String) As Boolean
        Dim sSql As String
        sSql = " SELECT * FROM brsmslist "
        sSql += vbLf & " WHERE sms_saup = '" & MySqlHelper.EscapeString(saR.Saup & "") & "' "
        sSql += vbLf & " AND sms_jogun = '" & MySqlHelper.EscapeString(saR.Jogun & "") & "' "
        sSql += vbLf & " AND sms_jogun1 = '" & MySqlHelper.EscapeString(saR.Jogun1 & "") & "' "
        sSql += vbLf & " AND sms_chart = '" & MySqlHelper.EscapeString(Chart & "") & "' "
        sSql += vbLf & " AND sms_etc1 = '" & "1" & "' "
        sSql += vbLf & " AND sms_etc2 = '" & MySqlHelper.EscapeString(Ymd & "") & "' "

        Dim dt As DataTable = My_SELECT(myCon, sSql)
        If dt.Rows.Count = 0 Then
            smsListExist = False
        Else
            smsListExist = True
        End If
    End Function

    ''' <summary>
    ''' Replaces [NAME], [멘트1], [멘트2] and [송신자] in order, then appends the parts to tMsg from index
    ''' 1.
    ''' </summary>
    Private Sub MsgSlice(ByRef tMsg() As String, ByVal aMessage As String, ByVal Suname As String, ByVal sender As String, Optional Ment1 As String = "", Optional Ment2 As String = "")
        Dim i As Integer, tF As String, tL As String, tMsgBody As String, tMsgLen As Integer
        tMsgBody = Replace(aMessage, "[NAME]", Suname)

        tMsgBody = Replace(tMsgBody, "[멘트1]", Ment1)
        tMsgBody = Replace(tMsgBody, "[멘트2]", Ment2)

        tMsgBody = Replace(tMsgBody, "[송신자]", sender)

        tMsgLen = HLen(tMsgBody)
        tF = ""
        tL = ""
        Dim r As Integer
        Dim cou As Integer = 0

        '문자열 길이가 80보다 작거나 같은 경우: 넘어온 문자열을 그대로 사용한다.
        If tMsgLen <= 80 Then
            cou = cou + 1
            ReDim Preserve tMsg(cou)
            tMsg(cou) = tMsgBody
        Else
            tMsgLen = Len(tMsgBody)
            tF = ""
            ' Characters are added one at a time. When the running length reaches exactly 80, the
            ' part closes with that character. When it passes 80, the part closes without it, and
            ' that character starts the next part.
            For i = 1 To tMsgLen
                tL = Mid(tMsgBody, i, 1)
                r = HLen(tF & tL)
                If r = 80 Then
                    cou = cou + 1
                    ReDim Preserve tMsg(cou)
                    tMsg(cou) = tF & tL
                    tF = ""
                ElseIf r > 80 Then
                    cou = cou + 1
                    ReDim Preserve tMsg(cou)
                    tMsg(cou) = tF
                    tF = tL
                ElseIf i = tMsgLen Then
                    cou = cou + 1
                    ReDim Preserve tMsg(cou)
                    tMsg(cou) = tF & tL
                    tF = ""
                Else
                    tF = tF & tL
                End If
            Next
        End If

        ' Flushes the leftover from the overflow case as a final part. A leftover made only of
        ' whitespace is dropped.
        If Trim(tF) <> "" Then
            cou = cou + 1
            ReDim Preserve tMsg(cou)
            tMsg(cou) = tF
            tF = ""
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when piinformation has a row whose pi_jumin matches the encrypted jumin.
    ''' </summary>
    Private Function PersonInformationCheck(ByVal Jumin As String) As Boolean
        PersonInformationCheck = True
        Dim sSql As String
        sSql = " SELECT * FROM piinformation "
        sSql += vbCrLf & " WHERE pi_jumin = " & Encryptsql(Jumin) & " "
        Dim dt As DataTable = My_SELECT(myCon, sSql)
        If dt.Rows.Count = 0 Then
            PersonInformationCheck = False
        End If
    End Function

#Region "--------------------------------------- ＨＩＲＡ ＢＲＯＫＥＲ 설치점검 ---------------------------------------"
    ''' <summary>
    ''' Runs only when the program was started with "durstart" as its second argument and Setup181
    ''' is a number from 1 to 4. Setup181 selects the counter whose Yoyangno is used.
    ''' </summary>
    Private Sub HIRABROKERSetting(Optional SyncStart As Boolean = False)
        If UBound(Args) < 1 Then Exit Sub
        If Args(1) <> "durstart" Then Exit Sub
        If IsNumeric(WSREC.Setup181) = False Then Return
        If Val(WSREC.Setup181) < 1 Or Val(WSREC.Setup181) > 4 Then Return
        Dim Kwa As String
        Kwa = Trim(WSREC.Setup181)
        If Val(Kwa) < 1 Then Kwa = "01"
        Dim sKiho As String
        sKiho = WKSREC(Kwa).Yoyangno
        HIRADURStatusUpdate(sKiho, Kwa)
        If SyncStart = True Then
            HIRADURSync(sKiho)
        End If
    End Sub

    ' 창구별 자료연동 설정
    Private Sub HIRADURStatusUpdate(ByVal Yoyangkiho As String, ByVal Saup As String)
        ' After the install check, every counter from 01 to 04 that exists in WKSREC and shares
        ' this Yoyangno gets setup 067 = comIP and setup 068 = "10001".
        HIRABrokerInstallCheck(Yoyangkiho)
        Dim varArray() As String = {"01", "02", "03", "04"}
        Dim sKwa As String
        For Each sKwa In varArray
            If UBound(WKSREC) < Val(sKwa) Then Continue For
            If Yoyangkiho = WKSREC(sKwa).Yoyangno Then
                Call SetupSave(sKwa, "067", comIP)
                Call SetupSave(sKwa, "068", "10001")
            End If
        Next
        ' WKSREC is reloaded after the saves, so the in-memory settings match what was just
        ' written before the ini file and the status are updated.
        WKSREC = DllReflection("pelnodexSetupRead.dll", "clsSetupread").saupsetupRead(myCon, BasePath, False, "")
        COMIniSave(comIP, "10001")
        Call HIRABrokerStatusSend(Yoyangkiho, Saup)
    End Sub

    Private Sub BROKERIniSave(ByVal Yoyangkiho As String)
        Dim iniFile As String
        iniFile = Application.StartupPath & "\dur\HIRABROKER\hirabroker.ini"

        ' The file is changed only if it already exists. The port becomes 9301 when the fifth
        ' character of server setup 081 is "Y", and stays 9201 otherwise.
        If IO.File.Exists(iniFile) = True Then
            IniFile_Write(iniFile, "Common", "Ykiho", Yoyangkiho)
            IniFile_Write(iniFile, "Option", "UseCertAutoLogin", "1") ' 인증서 자동로그인
            Dim Port As String = "9201"
            If UCase(Mid(ServerSetupRead("00", "081"), 5, 1)) = "Y" Then Port = "9301"
            IniFile_Write(iniFile, "Server", "DUR_Port1", Port)
        End If
    End Sub

    Private Sub COMIniSave(nIP As String, nPort As String)
        Dim ResultWindow As String = "0"
        If UCase(WSREC.Setup178) = "Y" Then
            ResultWindow = "1"
        End If

        Dim iniFile As String = Application.StartupPath & "\dur\IHiraDur\Ihiradur.ini"
        ' Setup179 "2" turns broker use off and blanks the host and port. Any other value points
        ' the broker at nIP and nPort.
        If WSREC.Setup179 = "2" Then
            IniFile_Write(iniFile, "Broker", "Broker", "0")
            IniFile_Write(iniFile, "Broker", "BRO_Host1", "")
            IniFile_Write(iniFile, "Broker", "BRO_Port1", "")
        Else
            IniFile_Write(iniFile, "Broker", "Broker", "1")
            IniFile_Write(iniFile, "Broker", "BRO_Host1", nIP)
            IniFile_Write(iniFile, "Broker", "BRO_Port1", nPort)
        End If

        IniFile_Write(iniFile, "Option", "Windows_Start_Run", "0")
        IniFile_Write(iniFile, "Option", "Standard_Result_Window", ResultWindow)

        ' Sets RetryCycle in Sched.Ini to 5.
        IniFile_Write(Application.StartupPath & "\dur\IHiraDur\Sched.Ini", "SendDur", "RetryCycle", "5")

    End Sub
#End Region

#Region "--------------------------------------- Medihome Rev Server Start Check ---------------------------------------"

    ''' <summary>
    ''' Starts pelnodexMediHome.exe from BasePath only on the PC configured as MedihomeUsePC "Y"
    ''' with MedihomePCgubun "0", and only when a CI company name is set.
    ''' </summary>
    Private Sub MediHomeServerChk()
        If WSREC.MedihomeUsePC = "Y" And
            WSREC.MedihomePCgubun = "0" Then
            ' 2023.06.26 실손보험청구 청구사가 아닌 경우는 프로그램을 실행하지 않는다.
            If BaseListR.실손보험청구.CIcorpName = "" Then Return
            Dim myProcess = Process.GetProcessesByName("pelnodexMediHome")
            Dim OrderProc As Process = New Process()
            Dim strPrgmName = String.Format("{0}\pelnodexMediHome.exe", BasePath)

            ' Nothing is started when a pelnodexMediHome process is already running or the
            ' executable is missing.
            If myProcess.Length > 0 Then
                Return
            ElseIf My.Computer.FileSystem.FileExists(strPrgmName) Then
                ' The file name is run through the shell with its own folder as the working
                ' directory.
                OrderProc.StartInfo.FileName = IO.Path.GetFileName(strPrgmName)
                OrderProc.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(strPrgmName)
                OrderProc.StartInfo.UseShellExecute = True
                OrderProc.Start()
            End If
        Else
        End If
    End Sub

#End Region

End Class
