' Runs automatic SMS sending. SMSAutoSend reads each rule from smsautosend and checks whether the
' current time is near that rule's send time. For a matching rule it works out a target date and
' hands the rule to a search routine chosen by its condition code. SeekOfNewIn and SeekOfToday
' find patients for that date, drop rows that fail the optional personal-information check, format
' and validate mobile numbers, and pass each remaining row to SMSAdd. SMSSend_Center writes one
' message row into an SQL Server queue table, choosing MMS_MSG or SC_TRAN by message length.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports galvaVo.modMe
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Security.Cryptography

Partial Public Class frmClickDemon
    ''' <summary>
    ''' SMS 메모리 큐에 INSERT
    ''' </summary>
    Private Function SMSSend_Center(dR As DataRow, msCon As SqlConnection) As Boolean
        Dim SmsSQl As String = ""
        Dim Query As String
        Dim Reserve As String = ""
        Dim centerId As String
        Dim BuffS() As String
        Dim Ymdhns As String
        ' sms_sendymd must be either 8 digits (yyyyMMdd) or 14 digits (yyyyMMddHHmmss); any other
        ' length returns False before any insert.
        Ymdhns = Trim(dR!sms_sendymd & "")
        Try
            ' The function returns True only after an insert runs. A row whose sms_center is not
            ' "N" returns False, and any exception in the body is caught and also returns False.
            If UCase(Trim(dR!sms_center & "")) <> "N" Then Return False
            ' sms_reserve "1" stores "N" in the etc1 column and "2" stores "Y"; any other value
            ' leaves Reserve empty.
            If dR!sms_reserve = "1" Then
                Reserve = "N"
            ElseIf dR!sms_reserve = "2" Then
                Reserve = "Y"
            End If
            ' Setup219 is a comma-separated setting whose third item (index 2) is written as the
            ' id column; with fewer than three items the function returns False.
            BuffS = Strings.Split(WSREC.Setup219, ",")
            If UBound(BuffS) < 2 Then Return False
            centerId = BuffS(2)
            ' A date-only value gets noon appended, so "yyyyMMdd" becomes "yyyyMMdd120000" and
            ' then passes the length check below.
            If Ymdhns.Length = 8 Then Ymdhns &= "120000"
            If Ymdhns.Length <> 14 And Ymdhns.Length <> 8 Then Return False
            ' The connection is opened if needed and left open for the caller.
            If msCon.State <> ConnectionState.Open Then msCon.Open()
            ' When HLen of the right-trimmed message is over 90, the row goes to MMS_MSG;
            ' otherwise it goes to SC_TRAN.
            If HLen(RTrim(dR!sms_msg & "")) > 90 Then
                SmsSQl = "INSERT INTO MMS_MSG (SUBJECT,PHONE,CALLBACK,STATUS,REQDATE,MSG,FILE_CNT,FILE_PATH1, EXPIRETIME, id, etc1, etc2) "
                SmsSQl += vbCrLf & " VALUES (@subject,  @phone, "
                SmsSQl += vbCrLf & " @callback, "
                SmsSQl += vbCrLf & " '0', "
                ' An immediate send (sms_reserve "1") uses the server's GetDate(). Otherwise
                ' @reqdate is converted with style 21, so the parameter is added only in that case
                ' to match the SQL text.
                If (Trim(dR!sms_reserve & "") = "1") Then
                    SmsSQl += vbCrLf & "  GetDate(), "
                Else
                    SmsSQl += vbCrLf & " CONVERT(datetime, @reqdate, 21), "
                End If
                SmsSQl += vbCrLf & " @msg, "
                SmsSQl += vbCrLf & " 0, "
                SmsSQl += vbCrLf & " null, "
                SmsSQl += vbCrLf & " '43200', "
                SmsSQl += vbCrLf & " @id, "
                SmsSQl += vbCrLf & " @etc1, "
                SmsSQl += vbCrLf & " @etc2 ); "
                Using cmd As New SqlCommand(SmsSQl, msCon)
                    ' The subject is the first 20 characters of the message.
                    cmd.Parameters.AddWithValue("@subject", Strings.Left(RTrim(dR!sms_msg & ""), 20))
                    ' Dashes are stripped from both the recipient and callback numbers before they
                    ' are stored.
                    cmd.Parameters.AddWithValue("@phone", Replace(dR!sms_hptel & "", "-", ""))
                    cmd.Parameters.AddWithValue("@callback", Replace(dR!sms_sendtel & "", "-", ""))
                    If (Trim(dR!sms_reserve & "") <> "1") Then
                        ' Val turns the 14 digits into a number that the mask "0000-00-00
                        ' 00:00:00" lays out as "yyyy-MM-dd HH:mm:ss".
                        cmd.Parameters.AddWithValue("@reqdate", Format(Val(Ymdhns), "0000-00-00 00:00:00"))
                    End If
                    cmd.Parameters.AddWithValue("@msg", RTrim(dR!sms_msg & ""))
                    cmd.Parameters.AddWithValue("@id", centerId)
                    cmd.Parameters.AddWithValue("@etc1", Reserve)
                    cmd.Parameters.AddWithValue("@etc2", dR!sms_name & "")
                    cmd.ExecuteNonQuery()
                End Using
            Else
                SmsSQl = "INSERT INTO SC_TRAN (TR_SENDDATE, TR_ID, TR_SENDSTAT, TR_MSGTYPE,TR_PHONE, TR_CALLBACK ,TR_MSG, TR_ETC1, TR_ETC2) VALUES "
                SmsSQl += vbCrLf & "(@senddate, "
                SmsSQl += vbCrLf & "@id,"

                SmsSQl += vbCrLf & "'0',"
                SmsSQl += vbCrLf & "'0',"
                SmsSQl += vbCrLf & "@phone,"
                SmsSQl += vbCrLf & "@callback,"
                SmsSQl += vbCrLf & "@msg,"
                SmsSQl += vbCrLf & "@etc1, "
                SmsSQl += vbCrLf & "@etc2 );"
                Using cmd As New SqlCommand(SmsSQl, msCon)
                    ' Unlike the MMS branch, SC_TRAN always takes the formatted sms_sendymd value
                    ' as its send date, whatever sms_reserve is.
                    cmd.Parameters.AddWithValue("@senddate", Format(Val(Ymdhns), "0000-00-00 00:00:00"))
                    cmd.Parameters.AddWithValue("@id", centerId)
                    cmd.Parameters.AddWithValue("@phone", Replace(dR!sms_hptel & "", "-", ""))
                    cmd.Parameters.AddWithValue("@callback", Replace(dR!sms_sendtel & "", "-", ""))
                    cmd.Parameters.AddWithValue("@msg", RTrim(dR!sms_msg & ""))
                    cmd.Parameters.AddWithValue("@etc1", Reserve)
                    cmd.Parameters.AddWithValue("@etc2", dR!sms_name & "")
                    cmd.ExecuteNonQuery()
                End Using
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub SMSAutoSend()
        Dim TodayYmd As String
        Dim AutoSql As String
        Dim dT As DataTable
        ' A single record is reused for every rule, and every field is reassigned at the top of
        ' each pass before it is used.
        Dim saR As New SMSAutoRecord
        TableExist(myCon, "", WSREC.DBDir, "smsautosend", True)
        TodayYmd = Format(Today, "yyyyMMdd")
        ' Rules run in ascending sas_auto order, and each rule is evaluated on its own.
        AutoSql = " SELECT * FROM smsautosend "
        AutoSql += vbLf & " ORDER BY sas_auto ASC "
        dT = My_SELECT(myCon, AutoSql, "")
        If dT.Rows.Count = 0 Then
            dT = Nothing
            Exit Sub
        End If
        For Each dR As DataRow In dT.Rows
            saR.Auto = dR!sas_auto
            saR.Saup = Trim(dR!sas_saup & "")
            saR.Jogun = GetStr(Trim(dR!sas_jogun & ""), 0)
            saR.Jogun1 = GetStr(Trim(dR!sas_jogun1 & ""), 0)
            saR.aType = Trim(dR!sas_type & "")
            saR.termDay = dR!sas_termday
            saR.termHour = dR!sas_termhour
            saR.sendTime = GetStr(Trim(dR!sas_sendtime & ""), 0)
            saR.Msg = RTrim(GetStr(dR!sas_msg & "", 0))
            saR.sender = GetStr(Trim(dR!sas_sender & ""), 0)
            saR.sendTel = GetStr(Trim(dR!sas_sendtel & ""), 0)
            saR.Etc1 = GetStr(Trim(dR!sas_etc1 & ""), 0)
            saR.Etc2 = GetStr(Trim(dR!sas_etc2 & ""), 0)
            saR.Etc3 = GetStr(Trim(dR!sas_etc3 & ""), 0)
            saR.Etc4 = GetStr(Trim(dR!sas_etc4 & ""), 0)
            saR.Etc5 = GetStr(Trim(dR!sas_etc5 & ""), 0)
            ' Hanbang comes from the per-business settings for the rule's sas_saup. SeekOfToday
            ' uses it to pick which directory holds the visit tables.
            saR.Hanbang = Trim(WKSREC(saR.Saup).kSetup11)

            Dim nowTime As String = Format(Now, "HHmm")
            ' This is a window of two minutes either side of sendTime. For example, "0930" & "01"
            ' becomes 93001, formatted as "09:30:01", which gives "0928" to "0932". The
            ' fixed-width HHmm strings compare correctly as text; a window across midnight, such
            ' as "2359" giving "2357" to "0001", holds times after its start or before its end.
            Dim sendStart As String = Format(DateAdd("n", -2, Format(Val(saR.sendTime & "01"), "00:00:00")), "HHmm")
            Dim sendEnd As String = Format(DateAdd("n", +2, Format(Val(saR.sendTime & "01"), "00:00:00")), "HHmm")
            Dim termYmd As String

            ' termYmd defaults to today. For a positive termDay, aType "0" moves the date back and
            ' any other aType moves it forward; with termDay 3 and aType "0", it becomes three
            ' days before today.
            termYmd = TodayYmd
            If (saR.termDay > 0) Then
                '날짜 자동 계산
                If Trim(saR.aType) = "0" Then
                    termYmd = Format(DateAdd("d", -saR.termDay, Format(Val(TodayYmd), "0000-00-00")), "yyyyMMdd")
                Else
                    termYmd = Format(DateAdd("d", saR.termDay, Format(Val(TodayYmd), "0000-00-00")), "yyyyMMdd")
                End If
            End If

            ' The first test covers a window within one day. The second test applies only when the
            ' start is later than the end.
            If (Trim(nowTime) >= Trim(sendStart) And Trim(nowTime) <= Trim(sendEnd)) Or
               (Trim(sendStart) > Trim(sendEnd) And (Trim(nowTime) >= Trim(sendStart) Or Trim(nowTime) <= Trim(sendEnd))) Then

                ' Only condition codes 01, 02, 06 and 08 lead to a search; other codes do nothing
                ' for that rule.
                Select Case Trim(saR.Jogun)
                    Case "01" '01.당일접수대상
                        SeekOfNewIn(saR, termYmd)
                    Case "02" '02.당일진료대상
                        SeekOfToday(saR, termYmd)
                    Case "06" '06.예약환자대상
                        SeekOfYeyak(saR, termYmd)
                    Case "08" '08.초진환자대상
                        SeekOfTewon(saR, termYmd)
                End Select
            End If


        Next
        dT = Nothing
    End Sub

    Private Sub SeekOfNewIn(saR As SMSAutoRecord, Ymd As String)
        Dim dT As DataTable
        Dim NewSel As String
        ' Ymd is built from formatted digits and placed directly into the SQL text. The resident
        ' number is decrypted in SQL by Decryptsql and again in code with DecryptValue, using
        ' wj_enctype.
        NewSel = " SELECT wj_chart, wj_suname, wj_hptel, " & Decryptsql("wj_jumin", "wj_jumin") & ", wj_enctype FROM wj "
        NewSel += vbLf & " WHERE wj_fymd = '" & Ymd & "' "
        NewSel += vbLf & " ORDER BY wj_chart "
        dT = My_SELECT(myCon, NewSel, "")
        If dT.Rows.Count = 0 Then
            dT = Nothing
            Exit Sub
        End If
        Dim chartNo As String
        Dim sName As String
        Dim pHone As String
        Dim Pre As String
        Dim Post As String
        Dim Line As String
        Dim mobilePrefix As String
        Dim secureNumber As String
        For Each dR As DataRow In dT.Rows
            chartNo = Trim(dR.Item("wj_chart") & "")
            pHone = NumericSeek(Trim(dR.Item("wj_hptel") & ""))
            sName = Trim(dR.Item("wj_suname") & "")
            secureNumber = DecryptValue(Trim(dR.Item("wj_jumin") & ""), Trim(dR.Item("wj_enctype") & ""))

            ' When Setup137 is "Y", a patient whose decrypted number fails PersonInformationCheck
            ' is skipped.
            If (UCase(WSREC.Setup137) = "Y") Then
                If PersonInformationCheck(secureNumber) = False Then Continue For
            End If

            ' After NumericSeek, the number must be numeric and 10 or 11 characters long, or the
            ' row is skipped.
            If (Trim(pHone) = "" Or Len(pHone) < 10 Or Len(pHone) > 11 Or Not IsNumeric(pHone)) Then Continue For
            ' A 10-digit number splits 3-3-4 and an 11-digit number splits 3-4-4, so "0161234567"
            ' becomes "016", "123" and "4567".
            If Len(pHone) = 10 Then
                Pre = Strings.Left(pHone, 3)
                Post = Mid(pHone, 4, 3)
                Line = Mid(pHone, 7, 4)
            Else
                Pre = Strings.Left(pHone, 3)
                Post = Mid(pHone, 4, 4)
                Line = Mid(pHone, 8, 4)
            End If
            ' CInt drops leading zeros from the middle group. For example, "01001234567" becomes
            ' "010-123-4567", while "01012345678" stays "010-1234-5678".
            pHone = Pre & "-" & CInt(Post) & "-" & Line
            ' Only the mobile prefixes 010, 011 and 016 to 019 pass; any other area code is
            ' skipped.
            mobilePrefix = Strings.Left(pHone, 3)
            If mobilePrefix <> "010" And mobilePrefix <> "011" And mobilePrefix <> "016" And mobilePrefix <> "017" And mobilePrefix <> "018" And mobilePrefix <> "019" Then Continue For
            ' A newly registered patient is queued only when JinryoSeek returns True for this
            ' rule, chart number and date.
            If JinryoSeek(saR, chartNo, Ymd) = False Then Continue For
            ' SMSAdd receives the dashed phone number and the target date, with the last two
            ' arguments empty.
            SMSAdd(saR, chartNo, sName, pHone, Ymd, "", "")
        Next
        dT = Nothing
    End Sub
    Private Sub SeekOfToday(saR As SMSAutoRecord, Ymd As String)
        Dim strDir As String
        Dim dT As DataTable
        Dim NewSel As String
        Dim chartNo As String
        Dim sName As String
        Dim pHone As String
        Dim Pre As String
        Dim Post As String
        Dim Line As String
        Dim mobilePrefix As String
        Dim secureNumber As String
        If UCase(saR.Hanbang) = "Y" Then
            ' The visit table name is the directory plus the business code plus ".jr" plus the
            ' yyyyMM part of Ymd, so each month has its own table.
            strDir = WSREC.MisDir & saR.Saup & ".jr" & Strings.Left(Ymd, 6)
        Else
            strDir = WSREC.JinryoDir & saR.Saup & ".jr" & Strings.Left(Ymd, 6)
        End If
        ' From here until On Error GoTo 0, a runtime error does not propagate; execution moves on
        ' to the next statement.
        On Error Resume Next
        ' DISTINCT keeps one row per patient even when that patient has several visit rows with
        ' jr_weibgu '2' on the date.
        NewSel = " SELECT DISTINCT wj_chart, wj_suname, wj_hptel, " & Decryptsql("wj_jumin", "wj_jumin") & ", wj_enctype FROM " & strDir & ", wj "
        NewSel += vbLf & " WHERE jr_chart = wj_chart "
        NewSel += vbLf & " AND jr_weibgu = '2'"
        NewSel += vbLf & " AND jr_ymd = '" & Ymd & "' "
        dT = My_SELECT(myCon, NewSel, "")
        If dT.Rows.Count = 0 Then
            dT = Nothing
            On Error GoTo 0
            Exit Sub
        End If
        For Each dR As DataRow In dT.Rows
            chartNo = Trim(dR.Item("wj_chart") & "")
            pHone = NumericSeek(Trim(dR.Item("wj_hptel") & ""))
            sName = Trim(dR.Item("wj_suname") & "")
            secureNumber = DecryptValue(Trim(dR.Item("wj_jumin") & ""), Trim(dR.Item("wj_enctype") & ""))

            If (UCase(WSREC.Setup137) = "Y") Then
                If PersonInformationCheck(secureNumber) = False Then Continue For
            End If

            ' These checks match SeekOfNewIn, but this routine does not call JinryoSeek before
            ' adding the message.
            If (Trim(pHone) = "" Or Len(pHone) < 10 Or Len(pHone) > 11 Or Not IsNumeric(pHone)) Then Continue For
            If Len(pHone) = 10 Then
                Pre = Strings.Left(pHone, 3)
                Post = Mid(pHone, 4, 3)
                Line = Mid(pHone, 7, 4)
            Else
                Pre = Strings.Left(pHone, 3)
                Post = Mid(pHone, 4, 4)
                Line = Mid(pHone, 8, 4)
            End If
            pHone = Pre & "-" & CInt(Post) & "-" & Line
            mobilePrefix = Strings.Left(pHone, 3)
            If mobilePrefix <> "010" And mobilePrefix <> "011" And mobilePrefix <> "016" And mobilePrefix <> "017" And mobilePrefix <> "018" And mobilePrefix <> "019" Then Continue For
            SMSAdd(saR, chartNo, sName, pHone, Ymd, "", "")
        Next
        dT = Nothing
        ' Error handling is reset on both exit paths so the resume mode does not stay active after
        ' the procedure.
        On Error GoTo 0
        Exit Sub
    End Sub
End Class
