Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

Partial Public Class frmClickDemon


    ''' <summary>
    ''' Runs only when timePerTimeSeek allows it, using GrSetup/SEND TIME in SuClient.ini with 2 and
    ''' "h". It loads the local setup rows with su_kwamok '00' into Revval by su_no. Then, for each
    ''' WKSREC site with a Yoyangno, it REPLACEs a grsetup row on the server. Finally it stores the
    ''' server time as the new SEND TIME.
    ''' </summary>
    Private Sub grSetupSend()


        Dim nMaxVal As Integer = 250
        Dim strCode As String = ""

        Dim MyCC As MySqlConnection = Nothing
        Dim DtR As DataTable
        Dim strSQL As String
        Dim Revval() As String
        Dim nNo As Long
        Dim Revstr As String
        Dim i As Integer


        If timePerTimeSeek(Application.StartupPath, "SuClient.ini", "GrSetup", "SEND TIME", 2, "h") = False Then Exit Sub

        If ServerConnectMariaDB(MyCC) <> "Y" Then Exit Sub

        ' On an unallocated array this gives indexes 0 to 250. Unfilled slots stay Nothing and
        ' interpolate as empty strings, so they are written as ''.
        ReDim Preserve Revval(nMaxVal)

        strSQL = " SELECT * FROM setup "
        strSQL = strSQL & vbLf & " WHERE su_kwamok = '00' "
        strSQL = strSQL & vbLf & " ORDER BY su_no ASC "
        DtR = My_SELECT(myCon, strSQL, "")

        If DtR.Rows.Count > 0 Then

            For Each DR As DataRow In DtR.Rows
                ' Val turns "020" into 20 and text without a leading number into 0. su_no values
                ' above 250 are dropped.
                nNo = Val(Trim(DR("su_no") & ""))
                Revstr = Trim(DR("su_value") & "")
                If nNo <= UBound(Revval) Then
                    ' Values are escaped once here and later interpolated as they are.
                    Revval(nNo) = SqlText(Revstr)
                End If
            Next
        End If

        DtR = Nothing

        Dim fieldCode As New List(Of String)
        Dim valueCode As New List(Of String)

        ' Builds 50 column names gs_svr_201 to gs_svr_250 and their 50 quoted values, appended
        ' after the fixed column list.
        For i = 201 To nMaxVal
            fieldCode.Add($"gs_svr_{i}")
            valueCode.Add($"'{Revval(i)}'")
        Next

        ' Sites are indexed by two-digit text, so i = 3 reads WKSREC("03"). The loop stops at
        ' UBound - 1, so the last index is not sent.
        For i = 1 To UBound(WKSREC) - 1
            strCode = Format(Val(i), "00")
            If WKSREC(strCode).Yoyangno <> "" Then

                strSQL = $" 
REPLACE INTO grsetup(
gs_yoyangno, gs_saup, gs_syoyangno, gs_sangho, gs_daepyo, gs_saupno, gs_telno, gs_faxno, gs_email, gs_post, gs_addr, gs_jabojongbyul, gs_boho, gs_ediid, gs_chungname, gs_chungjumin, 
gs_ksetup4, gs_ksetup5, gs_ksetup10, gs_ksetup11, gs_ksetup3, gs_ksetup9, gs_ksetup12, gs_ksetup13, gs_ksetup14, gs_ksetup18, gs_ksetup19, gs_ksetup20, gs_ksetup21, gs_ksetup22, gs_ksetup26, 
gs_svr_2, gs_svr_3, gs_svr_4, gs_svr_5, gs_svr_6, gs_svr_7, gs_svr_8, gs_svr_9, gs_svr_10, gs_svr_11, gs_svr_13, gs_svr_15, gs_svr_16, gs_svr_18, gs_svr_19, gs_svr_20, gs_svr_24, gs_svr_28, 
gs_svr_31, gs_svr_32, gs_svr_33, gs_svr_34, gs_svr_37, gs_svr_38, gs_svr_40, gs_svr_53, gs_svr_54, gs_svr_55, gs_svr_56, gs_svr_57, gs_svr_59, gs_svr_60, gs_svr_61, gs_svr_62, gs_svr_63, 
gs_svr_64, gs_svr_65, gs_svr_66, gs_svr_68, gs_svr_72, gs_svr_76, gs_svr_78, gs_svr_79, gs_svr_80, gs_svr_81, gs_svr_82, gs_svr_89, gs_svr_91, gs_svr_92, gs_svr_93, gs_svr_94, gs_svr_96, 
gs_svr_97, gs_svr_98, gs_svr_101, gs_svr_109, gs_svr_110, gs_svr_111, gs_svr_116, gs_svr_117, gs_svr_118, gs_svr_119, gs_svr_120, gs_svr_121, gs_svr_122, gs_svr_123, gs_svr_125, gs_svr_127, 
gs_svr_129, gs_svr_130, gs_svr_131, gs_svr_133, gs_svr_135, gs_svr_137, gs_svr_140, gs_svr_142, gs_svr_143, gs_svr_144, gs_svr_150, gs_svr_151, gs_svr_152, gs_svr_153, gs_svr_158, gs_svr_163, 
gs_svr_164, gs_svr_165, gs_svr_168, gs_svr_169, gs_svr_171, gs_svr_172, gs_svr_173, gs_svr_174, gs_svr_175, gs_svr_176, gs_svr_177, gs_svr_178, gs_svr_179, gs_svr_180, gs_svr_181, gs_svr_182, 
gs_svr_183, gs_svr_184, gs_svr_185, gs_svr_186, gs_svr_187, gs_svr_188, gs_svr_189, gs_svr_190, gs_svr_191, gs_svr_192, gs_svr_193, gs_svr_194, gs_svr_195, gs_svr_196, gs_svr_197, gs_svr_198, 
gs_svr_199, gs_svr_200, 
{String.Join(",", fieldCode.ToArray)}) 
VALUES ( 
'{SqlText(WKSREC(strCode).Yoyangno)}',  '{strCode}', '{SqlText(WKSREC(strCode).SYoyangNo)}', '{SqlText(WKSREC(strCode).SangHo)}', '{SqlText(WKSREC(strCode).Daepyo)}', '{SqlText(WKSREC(strCode).SaupNo)}', 
'{SqlText(WKSREC(strCode).TelNo)}', '{SqlText(WKSREC(strCode).FaxNo)}', '{SqlText(WKSREC(strCode).EmailAddr)}', '{SqlText(WKSREC(strCode).PostNo)}', '{SqlText(WKSREC(strCode).Address)}', 
'{SqlText(WKSREC(strCode).JaboJongbyul)}', '{SqlText(WKSREC(strCode).Boho)}', '{SqlText(WKSREC(strCode).EdiAcceptID)}',  '{SqlText(WKSREC(strCode).ChungName)}', '{SqlText(WKSREC(strCode).ChungJuminNo)}', 
'{SqlText(WKSREC(strCode).kSetup4)}', '{SqlText(WKSREC(strCode).kSetup5)}', '{SqlText(WKSREC(strCode).kSetup10)}', '{SqlText(WKSREC(strCode).kSetup11)}', '{SqlText(WKSREC(strCode).kSetup3)}', 
'{SqlText(WKSREC(strCode).kSetup9)}', '{SqlText(WKSREC(strCode).kSetup12)}', '{SqlText(WKSREC(strCode).kSetup13)}', '{SqlText(WKSREC(strCode).kSetup14)}', '{SqlText(WKSREC(strCode).kSetup18)}', 
'{SqlText(WKSREC(strCode).kSetup19)}', '{SqlText(WKSREC(strCode).kSetup20)}', '{SqlText(WKSREC(strCode).kSetup21)}', '{SqlText(WKSREC(strCode).kSetup22)}', '{SqlText(WKSREC(strCode).kSetup26)}',

'{Revval(2)}','{Revval(3)}', '{Revval(4)}', '{Revval(5)}', '{Revval(6)}', '{Revval(7)}', '{Revval(8)}', '{Revval(9)}', '{Revval(10)}', '{Revval(11)}', 
'{Revval(13)}', '{Revval(15)}', '{Revval(16)}', '{Revval(18)}', '{Revval(19)}', '{Revval(20)}', '{Revval(24)}', '{Revval(28)}', '{Revval(31)}','{Revval(32)}', 
'{Revval(33)}', '{Revval(34)}', '{Revval(37)}', '{Revval(38)}', '{Revval(40)}', '{Revval(53)}', '{Revval(54)}', '{Revval(55)}','{Revval(56)}', '{Revval(57)}', 
'{Revval(59)}', '{Revval(60)}', '{Revval(61)}', '{Revval(62)}', '{Revval(63)}', '{Revval(64)}', '{Revval(65)}','{Revval(66)}', '{Revval(68)}', '{Revval(72)}', 
'{Revval(76)}', '{Revval(78)}', '{Revval(79)}', '{Revval(80)}', '{Revval(81)}', '{Revval(82)}','{Revval(89)}', '{Revval(91)}', '{Revval(92)}', '{Revval(93)}', 
'{Revval(94)}', '{Revval(96)}', '{Revval(97)}', '{Revval(98)}', '{Revval(101)}','{Revval(109)}', '{Revval(110)}', '{Revval(111)}', '{Revval(116)}', '{Revval(117)}', 
'{Revval(118)}', '{Revval(119)}', '{Revval(120)}', '{Revval(121)}','{Revval(122)}', '{Revval(123)}', '{Revval(125)}', '{Revval(127)}', '{Revval(129)}', 
'{Revval(130)}', '{Revval(131)}', '{Revval(133)}', '{Revval(135)}','{Revval(137)}', '{Revval(140)}', '{Revval(142)}', '{Revval(143)}', '{Revval(144)}', 
'{Revval(150)}', '{Revval(151)}', '{Revval(152)}', '{Revval(153)}','{Revval(158)}', '{Revval(163)}', '{Revval(164)}', '{Revval(165)}', '{Revval(168)}', 
'{Revval(169)}', '{Revval(171)}', '{Revval(172)}', '{Revval(173)}','{Revval(174)}', '{Revval(175)}', '{Revval(176)}', '{Revval(177)}','{Revval(178)}', '{Revval(179)}', 
'{Revval(180)}', '{Revval(181)}', '{Revval(182)}', '{Revval(183)}','{Revval(184)}', '{Revval(185)}', '{Revval(186)}', '{Revval(187)}','{Revval(188)}', '{Revval(189)}', 
'{Revval(190)}', '{Revval(191)}', '{Revval(192)}', '{Revval(193)}','{Revval(194)}', '{Revval(195)}', '{Revval(196)}', '{Revval(197)}','{Revval(198)}', '{Revval(199)}', 
'{Revval(200)}',
{String.Join(",", valueCode.ToArray)})   "

                ' Each site gets its own row, but every site's row carries the same Revval values.
                My_EXECUTE(MyCC, strSQL, "cpm")

            End If
        Next

        MyCC.Close()
        MyCC = Nothing

        ' The server time is reformatted as 0000-00-00 00:00:00. For example, 12345678901234
        ' becomes 1234-56-78 90:12:34.
        IniFile_Write(Application.StartupPath & "\SuClient.ini", "GrSetup", "SEND TIME", Format(Val(ServerTimeSeek()), "0000-00-00 00:00:00"))

    End Sub

    ''' <summary>
    ''' Downloads and starts the DRG installer when kdrg33.exe is missing or its modified time, as
    ''' 14 digits, sorts before a fixed cutoff. OrElse keeps FileDateTime from running on a missing
    ''' file. The installer is started without waiting, and a failed start is ignored.
    ''' </summary>
    Private Sub DrgIntfProgramCheck()
        Dim drgPath As String = Application.StartupPath & "\KDRG\kdrg33.exe"
        Dim installFileName As String = Application.StartupPath & "\InstallProgram\DRGInstall_eClick.exe"

        If Dir(drgPath) = "" OrElse Trim(Format(FileDateTime(drgPath), "yyyyMMddHHmmss")) < "20231227150706" Then
            IxneNex_HTTPDownLoad("http://www.clinic-vendor.example/EMR/InstallProgram/eClick/DRGInstall_eClick.exe", installFileName)
            If System.IO.File.Exists(installFileName) Then
                Try
                    Process.Start(installFileName)
                Catch ex As Exception

                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads cs_etc7 from the server's cs row (gubun '001') for the first site. It compares that
    ''' value with the third comma-separated part of local setup 00/020 and rewrites the local value
    ''' when the two differ. For example, a server value "Y" and local "A,B,N" give "A,B,Y".
    ''' </summary>
    Private Sub JaboEDISetting()
        Dim MyCC As MySqlConnection = Nothing
        Dim StrSQL As String
        Dim DtR As DataTable
        Dim Revval() As String
        Dim nCurVal As String = ""
        Dim nNowVal As String = ""

        If ServerConnectMariaDB(MyCC) <> "Y" Then Exit Sub

        StrSQL = " SELECT * FROM  cs  "
        StrSQL = StrSQL & vbCrLf & " WHERE cs_gubun ='001' "
        StrSQL = StrSQL & vbCrLf & " AND cs_code ='" & SqlText(WKSREC(1).Yoyangno) & "' "

        DtR = My_SELECT(MyCC, StrSQL, "cpm")
        If DtR.Rows.Count > 0 Then
            nCurVal = Trim(DtR.Rows(0).Item("cs_etc7") & "")
        End If
        DtR = Nothing


        ' The server connection is closed before the local update, which goes through myCon.
        If MyCC.State = ConnectionState.Open Then MyCC.Close()
        MyCC = Nothing

        Revval = Split(ServerSetupRead("00", "020"), ",")
        ' With fewer than three parts nNowVal stays "", so an empty server value causes no update.
        ' A single part "A" is padded to "A", " ", and the rewrite then becomes "A, ,Y".
        If UBound(Revval) < 2 Then
            If UBound(Revval) = 0 Then
                ReDim Preserve Revval(1)
                Revval(1) = " "
            ElseIf UBound(Revval) < 0 Then
                ReDim Preserve Revval(1)
                Revval(0) = " "
                Revval(1) = " "
            End If
        Else
            nNowVal = Revval(2)
        End If

        If nCurVal <> nNowVal Then
            StrSQL = " UPDATE setup SET "
            StrSQL = StrSQL & vbCrLf & " su_value = '" & SqlText(Revval(0)) & "," & SqlText(Revval(1)) & "," & SqlText(nCurVal) & "' "
            StrSQL = StrSQL & vbCrLf & " WHERE su_kwamok ='00' AND su_no = '020' "
            My_EXECUTE(myCon, StrSQL, "")
        End If

    End Sub

    ''' <summary>
    ''' Runs when timePerTimeSeek allows it, using 1 and "h". It stamps this computer's row with the
    ''' database's current time. clientComputerUpdate later reads that stamp, computer_etc1, to drop
    ''' stale computers.
    ''' </summary>
    Private Sub computerUpdate()
        Dim strSQL As String

        If timePerTimeSeek(Application.StartupPath, "SuClient.ini", "Update Setting", "Last Computer Time", 1, "h") = False Then Exit Sub

        strSQL = " UPDATE computer SET "
        strSQL = strSQL & vbCrLf & " computer_etc1 = DATE_FORMAT(now(), '%Y-%m-%d %H:%i:%s') "
        strSQL = strSQL & vbCrLf & " WHERE computer_name = '" & SqlText(COMNAME) & "' "
        My_EXECUTE(myCon, strSQL, "")

        IniFile_Write(Application.StartupPath & "\SuClient.ini", "Update Setting", "Last Computer Time", Format(Val(ServerTimeSeek()), "0000-00-00 00:00:00"))

    End Sub

    ''' <summary>
    ''' Returns the lowest doctor_saup among doctors active on Ymd. A doctor is active when there is
    ''' no jungji and doctor_ymd is on or before Ymd, or when Ymd lies between doctor_ymd and jungji
    ''' inclusive. Comparisons are on yyyyMMdd strings. Returns "01" when no doctor matches.
    ''' </summary>
    Private Function doctorFirstSaupSeek(Ymd As String) As String
        Dim strSQL As String
        Dim DtR As DataTable
        Dim nResult As String

        strSQL = " SELECT DISTINCT doctor_saup FROM doctor "
        strSQL = strSQL & vbLf & " WHERE (( doctor_jungji = '' AND doctor_ymd <= '" & SqlText(Ymd) & "' ) "
        strSQL = strSQL & vbLf & " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & SqlText(Ymd) & "' AND doctor_jungji >= '" & SqlText(Ymd) & "' )) "

        strSQL = strSQL & vbLf & " ORDER BY doctor_saup ASC "
        DtR = My_SELECT(myCon, strSQL, "")
        If DtR.Rows.Count = 0 Then
            nResult = "01"
        Else
            nResult = Trim(DtR.Rows(0).Item("doctor_saup") & "")
        End If
        DtR = Nothing

        Return nResult

    End Function

    ''' <summary>
    ''' Asks [get] for the last element of the comma split and trims it. The ?. passes a Nothing
    ''' result through unchanged.
    ''' </summary>
    Private Function GetLastFrameWorkVersion(framework As String) As String
        Dim ListVersion() As String
        ListVersion = Split(framework, ",")
        Return [get](ListVersion, ListVersion.Length - 1)?.Trim()
    End Function

    ''' <summary>
    ''' Returns at once for the Yoyangno values listed in the Select Case, and when timePerTimeSeek
    ''' refuses (3, "h"). Otherwise it clears this site's '001' rows in the server's
    ''' clientcomputerlist and rebuilds them from the local computer table. Local rows with an empty
    ''' computer_etc1, or one more than 15 days old, are deleted instead of sent.
    ''' </summary>
    Private Sub clientComputerUpdate()
        Dim strSQL As String
        Dim MyCC As MySqlConnection = Nothing
        Dim DtR As DataTable
        Dim strComputerIp As String
        ' The doctor lookup runs before the time gate, so it happens on every call.
        Dim strFirstYoyangkiho As String = doctorFirstSaupSeek(Format(Today, "yyyyMMdd"))
        Dim strCurYoyangkiho As String = Trim(WKSREC(strFirstYoyangkiho).Yoyangno)
        Dim strComputerName As String
        Dim strLastDate As String
        Dim strUName As String
        Dim strLastDateVal As String
        Dim strToday As String
        Dim strMacAddress As String
        Dim strWinVersion As String
        Dim strFrameWork As String
        Dim strBuildVersion As String
        Dim strVersionName As String
        Select Case Trim(strCurYoyangkiho)
            Case "10000001", "10000002", "10000003", "10000011"
                Exit Sub
            Case "10170068", "99100001", "99999999"
                Exit Sub
        End Select

        If timePerTimeSeek(Application.StartupPath, "SuClient.ini", "Update Setting", "Client Compueter Update Time", 3, "h") = False Then Exit Sub

        If ServerConnectMariaDB(MyCC) = "Y" Then
            strSQL = " DELETE FROM clientcomputerlist "
            strSQL = strSQL & vbCrLf & " WHERE ccl_gubun = '001' "
            strSQL = strSQL & vbCrLf & " AND ccl_yoyangkiho = '" & SqlText(strCurYoyangkiho) & "' "
            My_EXECUTE(MyCC, strSQL, "cpm")

            strToday = Format(Today, "yyyyMMdd")
            ' From here on, any error jumps to Err_Line. That skips the remaining computers and
            ' the INI stamp, so the next call retries.
            On Error GoTo Err_Line
            strSQL = " SELECT * FROM computer "
            strSQL = strSQL & vbLf & " ORDER BY computer_name ASC "
            DtR = My_SELECT(myCon, strSQL, "")
            If DtR.Rows.Count > 0 Then
                For Each DR As DataRow In DtR.Rows
                    ' DoEvents lets other UI events run in the middle of the loop.
                    Application.DoEvents()
                    strComputerName = Trim(DR("computer_name") & "")
                    strUName = Trim(DR("computer_uname") & "")
                    strLastDate = Trim(DR("computer_etc1") & "")
                    strComputerIp = Trim(DR("computer_ip") & "")

                    strMacAddress = Trim(DR("computer_etc2") & "")
                    strWinVersion = Trim(DR("computer_winversion") & "")
                    strFrameWork = Trim(DR("computer_framework") & "")
                    strFrameWork = GetLastFrameWorkVersion(strFrameWork)
                    strBuildVersion = Trim(DR("computer_buildversion") & "")
                    strVersionName = Trim(DR("computer_versionname") & "")

                    strLastDateVal = Strings.Left(Replace(strLastDate, "-", ""), 8)
                    If Trim(strLastDateVal) = "" Then
                        computerNameDelete(strComputerName)
                        Continue For
                    Else
                        strLastDateVal = Format(Val(strLastDateVal), "0000-00-00")
                        ' DateDiff counts day boundaries. A stamp exactly 15 days old is kept, and
                        ' 16 days old is deleted.
                        If DateDiff("d", strLastDateVal, Format(Val(strToday), "0000-00-00")) > 15 Then
                            computerNameDelete(strComputerName)
                            Continue For
                        End If
                    End If

                    strSQL = " REPLACE INTO clientcomputerlist "
                    strSQL = strSQL & vbCrLf & " ( ccl_gubun, ccl_yoyangkiho, ccl_computername, ccl_lastdate, ccl_uname, ccl_computerip, ccl_macaddress, ccl_winversion, ccl_framework, ccl_etc1, ccl_etc2, ccl_etc3, "
                    strSQL = strSQL & vbCrLf & " ccl_buildversion, ccl_versionname ) "
                    strSQL = strSQL & vbCrLf & " VALUES ( "
                    strSQL = strSQL & vbCrLf & " '001', '" & SqlText(strCurYoyangkiho) & "', '" & SqlText(strComputerName) & "', '" & SqlText(strLastDate) & "', '" & SqlText(strUName) & "', '" & SqlText(strComputerIp) & "', '" & SqlText(strMacAddress) & "', '" & SqlText(strWinVersion) & "', '" & SqlText(strFrameWork) & "', "
                    strSQL = strSQL & vbCrLf & " '', '', '', '" & SqlText(strBuildVersion) & "', '" & SqlText(strVersionName) & "' ) "
                    My_EXECUTE(MyCC, strSQL, "cpm")

                Next
            End If
            DtR = Nothing

            IniFile_Write(Application.StartupPath & "\SuClient.ini", "Update Setting", "Client Compueter Update Time", Format(Val(ServerTimeSeek()), "0000-00-00 00:00:00"))

' Reached both normally and on error, so the server connection is closed either way.
Err_Line:
            If MyCC.State = ConnectionState.Open Then MyCC.Close()
            MyCC = Nothing
            On Error GoTo 0
        End If
    End Sub

    ''' <summary>
    ''' Deletes from the local computer table by exact name.
    ''' </summary>
    Private Sub computerNameDelete(computerName As String)
        Dim strSQL As String
        strSQL = " DELETE FROM computer "
        strSQL = strSQL & vbCrLf & " WHERE computer_name = '" & SqlText(computerName) & "' "
        My_EXECUTE(myCon, strSQL, "")
    End Sub


    ''' <summary>
    ''' True when the server's clientcomputerlist has any row for this Yoyangkiho and computer name,
    ''' whatever its ccl_gubun.
    ''' </summary>
    Private Function computerNameExist(svCon As MySqlConnection, Yoyangkiho As String, computerName As String) As Boolean
        Dim strSQL As String


        strSQL = " SELECT * FROM clientcomputerlist "
        strSQL = strSQL & vbLf & " WHERE ccl_yoyangkiho = '" & SqlText(Yoyangkiho) & "' "
        strSQL = strSQL & vbLf & " AND ccl_computername = '" & SqlText(computerName) & "' "


        If My_SELECT(svCon, strSQL, "cpm").Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Adds a proupdateclient row for this computer only when none exists, taking puc_version from
    ''' WSREC.Setup59. Existing rows are left as they are.
    ''' </summary>
    Private Sub computerVersionSeek()
        Dim strSQL As String
        Dim DtR As DataTable

        strSQL = " SELECT * FROM proupdateclient "
        strSQL = strSQL & vbLf & " WHERE puc_computername = '" & SqlText(COMNAME) & "' "
        strSQL = strSQL & vbLf & " LIMIT 1 "
        DtR = My_SELECT(myCon, strSQL, "")
        If DtR.Rows.Count <= 0 Then
            strSQL = " REPLACE INTO proupdateclient "
            strSQL = strSQL & vbCrLf & " ( puc_gubun, puc_yoyangkiho, puc_computername, puc_version, puc_uname,  puc_etc1, puc_etc2, puc_etc3 ) "
            strSQL = strSQL & vbCrLf & " VALUES ( "
            strSQL = strSQL & vbCrLf & " '001', '" & SqlText(WKSREC(1).Yoyangno) & "', '" & SqlText(COMNAME) & "', '" & SqlText(WSREC.Setup59) & "', '', '', '', '' ) "
            My_EXECUTE(myCon, strSQL, "")
        End If
        DtR = Nothing

    End Sub

    ''' <summary>
    ''' Nothing becomes ""; other text is escaped for use inside single-quoted SQL literals, and
    ''' callers supply the quotes.
    ''' </summary>
    Private Function SqlText(value As String) As String
        If value Is Nothing Then Return ""
        Return MySqlHelper.EscapeString(value)
    End Function


End Class
