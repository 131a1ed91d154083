' A tray-resident form that connects to the local database, reads base data and this computer's
' department codes, then starts a 1-second demon timer and runs a series of install and setup
' checks. Load blocks in a message-pumping loop until the shared myCon is open, while a 10-second
' connection timer keeps calling DbConLoad2 until it succeeds. Shared module state such as myCon,
' COMNAME, WSREC, WKSREC, userBu, userPart and stationSql is read and written across these
' methods. NoticeSave copies notices from a remote MariaDB server into the local nt table and
' writes values read over ODBC into setup rows. Menu handlers pause tmrDemon around modal work,
' and closing the form disposes the timers and the shared connection.
Imports MySql.Data.MySqlClient
Imports System.IO
Imports DevExpress.Utils.Storage
Imports DevExpress.XtraEditors.Filtering.Templates
Imports System.Data.Odbc
Imports pelnodexModCommon.modCommon
Imports pelnodexControls
Imports galvaVo.Controllers

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmClickDemon
    Inherits System.Windows.Forms.Form
    Implements IClickDemon

    ''' <summary>
    ''' Assigned only through IClickDemon.SetController.
    ''' </summary>
    Private Property Cont As ClickDemonController

    ''' <summary>
    ''' Becomes True only at the very end of Load, after every startup check has returned.
    ''' </summary>
    Private FormLoad As Boolean = False

    ''' <summary>
    ''' Filled in Load from GetCommandLineArgs, whose element 0 is the program path rather than a
    ''' user argument.
    ''' </summary>
    Dim Args() As String 'Application arguments

    Private emergencyTimer As EmergencyTimer

    ''' <summary>
    ''' Created in the constructor but started only when the first DbConLoad2 call in Load fails.
    ''' </summary>
    Private WithEvents timerConnection As Timer

    ''' <summary>
    ''' Set during Load to the installer under InstallProgram that matches the OS bitness.
    ''' </summary>
    Private insFile As String

    'Windows Form 디자이너 필요합니다.
    Private components As System.ComponentModel.IContainer

    'system tray 메뉴들
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 종료ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrDemon As System.Windows.Forms.Timer
    Friend WithEvents ComputerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 백업설정ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 설정 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi쪽지 As System.Windows.Forms.ToolStripMenuItem

    Public Sub New()
        InitializeComponent()
        ' The interval is 10000 ms, so a failed connection is retried every 10 seconds once the
        ' timer is started.
        timerConnection = New Timer() With {.Interval = 10000}
    End Sub

    Private Sub SetController(clickDemonController As ClickDemonController) Implements IClickDemon.SetController
        Me.Cont = clickDemonController
    End Sub

    ''' <summary>
    ''' Each Dispose sits inside one Try with an empty Catch, so a failing Dispose cannot stop the
    ''' close. Disposing myCon also closes the connection that every query in this form shares.
    ''' </summary>
    Private Sub frmClickDemon_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            emergencyTimer?.Dispose()
            timerConnection?.Dispose()
            tmrDemon?.Dispose()

            myCon?.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only a missing or Closed connection triggers a retry, and any other state is left alone. The
    ''' timer keeps ticking until DbConLoad2 returns True and then stops itself.
    ''' </summary>
    Private Sub timerConnection_Tick(sender As Object, e As EventArgs) Handles timerConnection.Tick
        If (myCon Is Nothing) OrElse (myCon.State = ConnectionState.Closed) Then
            If (DbConLoad2(True)) Then
                timerConnection.[Stop]()
            End If
        End If
    End Sub

    Private Sub frmClickDemon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Args = System.Environment.GetCommandLineArgs

        BasePath = Application.StartupPath

        ' If the first attempt fails, timerConnection takes over the retries while the loop below
        ' waits.
        If DbConLoad2(True) = False Then
            timerConnection.Start()
        End If

        ' Application.DoEvents pumps messages so timerConnection_Tick can fire and reconnect
        ' during the wait. GoTo Retry1 jumps to the end of the body and acts as Continue Do. There
        ' is no timeout, so Load does not go on until myCon is open.
        Do While True
            Application.DoEvents()
            If myCon Is Nothing Then GoTo Retry1
            If myCon.State <> ConnectionState.Open Then GoTo Retry1

            Exit Do
Retry1:
        Loop

        ' The lookups from here on query through myCon, so they depend on the open connection
        ' reached by the loop above.
        BaseListDataRead()

        ComNameSeek()

        BuseSeekFromComname()

        ' Enabled is set before Interval, and from here on the timer ticks every 1000 ms.
        tmrDemon.Enabled = True
        tmrDemon.Interval = 1000

        comIP = ComputerIPSeek(COMNAME)

        If UCase(WSREC.Setup64) <> "Y" Then
            HIRACOMInstallCheck()
        End If

        ' This reads as ((Not Setup64="Y") And Setup180="Y") AndAlso open connection. The two
        ' compares are case-insensitive, and Setup180 is trimmed first. tmrDemon is switched off
        ' around HIRABROKERSetting so that no tick runs during the call.
        If Not UCase(WSREC.Setup64) = "Y" And UCase(Trim(WSREC.Setup180)) = "Y" AndAlso myCon.State = ConnectionState.Open Then
            Me.tmrDemon.Enabled = False
            HIRABROKERSetting(False)
            Me.tmrDemon.Enabled = True
        End If

        '마약류 조회 설치 파일 경로
        If Environment.Is64BitOperatingSystem = True Then
            insFile = Application.StartupPath & "\InstallProgram\마약류투약조회설치(eClick)_64bit.exe"
        Else
            insFile = Application.StartupPath & "\InstallProgram\마약류투약조회설치(eClick)_32bit.exe"
        End If

        MediHomeServerChk()

        PDSModuleInstallCheck()

        DrgIntfProgramCheck()

        '주민번호 복호화/암호화처리
        If WSREC.Setup237 = "H" Then
            hiraCryptCheck()
        End If

        ' Reads section "0002", key "77" of Suclient.ini. ToUpper makes "y" count as well.
        If IniFile_Read(Application.StartupPath & "\Suclient.ini", "0002", "77").ToUpper = "Y" Then
            '수가적용 설치파일 설치
            JagukInstall()
        End If

        FormLoad = True

    End Sub

    ''' <summary>
    ''' Looks up computer_bigo for the row whose computer_name equals COMNAME. The first two
    ''' characters go to userBu, and the next pairs go to userPart. If no row matches, userBu,
    ''' userPart and stationSql keep their previous values.
    ''' </summary>
    Private Sub BuseSeekFromComname()

        Dim uSql As String = ""
        Dim uData As DataTable = Nothing
        Dim buse As String = ""

        uSql = " SELECT computer_bigo FROM computer "
        ' Appending "" turns a Nothing COMNAME into an empty string before it is escaped.
        uSql = uSql & ControlChars.Lf & " WHERE computer_name = '" & MySqlHelper.EscapeString(COMNAME & "") & "' "
        uData = My_SELECT(myCon, uSql, "")

        If uData.Rows.Count > 0 Then
            buse = Trim(uData.Rows(0).Item("computer_bigo") & "")
            userBu = Strings.Left(buse, 2)

            ' All three parts are cleared first, so a code other than "06" or "11" leaves them
            ' empty.
            userPart(0) = ""
            userPart(1) = ""
            userPart(2) = ""

            Select Case Trim(userBu)
                Case "06"
                    userPart(0) = Mid(buse, 3, 2)

                Case "11"
                    stationSql = ""
                    ' A code such as "110005" seeds stationSql with "00" and leaves userPart(0)
                    ' empty, so only "05" then goes through stationSeek together with "00".
                    If Mid(buse, 3, 2) = "00" Then
                        stationSql = "00"
                    Else
                        userPart(0) = Mid(buse, 3, 2)
                        If Trim(userPart(0)) <> "" Then stationSql = stationSeek(userPart(0), stationSql)
                    End If
                    ' Mid past the end of the string returns "". For "1101", userPart(1) and
                    ' userPart(2) are empty and stationSeek is skipped for them.
                    userPart(1) = Mid(buse, 5, 2)
                    If Trim(userPart(1)) <> "" Then stationSql = stationSeek(userPart(1), stationSql)
                    userPart(2) = Mid(buse, 7, 2)
                    If Trim(userPart(2)) <> "" Then stationSql = stationSeek(userPart(2), stationSql)

            End Select

        End If

        uData = Nothing

    End Sub

    ''' <summary>
    ''' Same decoding as BuseSeekFromComname, but it matches on computer_Uname and has no "00"
    ''' special case. For "11", userPart(0) is always passed to stationSeek when it is not blank.
    ''' </summary>
    Private Sub BuseSeekFromID()

        Dim uSql As String = ""
        Dim uData As DataTable = Nothing
        Dim buse As String = ""

        uSql = " SELECT computer_bigo FROM computer "
        uSql = uSql & ControlChars.Lf & " WHERE computer_Uname = '" & MySqlHelper.EscapeString(COMNAME & "") & "' "
        uData = My_SELECT(myCon, uSql, "")

        If uData.Rows.Count > 0 Then
            buse = Trim(uData.Rows(0).Item("computer_bigo") & "")
            userBu = Strings.Left(buse, 2)

            userPart(0) = ""
            userPart(1) = ""
            userPart(2) = ""

            Select Case Trim(userBu)
                Case "06"
                    userPart(0) = Mid(buse, 3, 2)

                Case "11"
                    stationSql = ""
                    userPart(0) = Mid(buse, 3, 2)
                    If Trim(userPart(0)) <> "" Then stationSql = stationSeek(userPart(0), stationSql)
                    userPart(1) = Mid(buse, 5, 2)
                    If Trim(userPart(1)) <> "" Then stationSql = stationSeek(userPart(1), stationSql)
                    userPart(2) = Mid(buse, 7, 2)
                    If Trim(userPart(2)) <> "" Then stationSql = stationSeek(userPart(2), stationSql)

            End Select

        End If

        uData = Nothing

    End Sub

    Private Sub ComputerUpdateCheck()

        ' An empty process array (upper bound -1) means pelnodexUpdate is not running, so it is
        ' started hidden with "C2".
        If Process.GetProcessesByName("pelnodexUpdate").GetUpperBound(0) < 0 Then
            Dim startupInfo As New ProcessStartInfo("pelnodexUpdate.exe")
            startupInfo.Arguments = "C2"
            startupInfo.WindowStyle = ProcessWindowStyle.Hidden
            Process.Start(startupInfo)
        End If

    End Sub

    ''' <summary>
    ''' Lists every versionlist entry newer than Version and inserts a proupdate row for each one
    ''' this yoyangkiho lacks. The versions are compared as strings, so ordering is lexical. For
    ''' example, with Version "2.0", a newer list of 2.1 and 2.2, and 2.1 already in proupdate, only
    ''' 2.2 is inserted.
    ''' </summary>
    Private Sub ServerTableInsert(ByVal Version As String, ByVal sCon As MySqlConnection)

        Dim vSql As String
        Dim vData As DataTable
        Dim iSql As String
        Dim uData As DataTable
        Dim missing As Boolean

        vSql = " SELECT DISTINCT vl_version FROM versionlist " _
             & " WHERE vl_version > '" & MySqlHelper.EscapeString(Version & "") & "' " _
             & " ORDER BY vl_version "
        vData = My_SELECT(sCon, vSql, "cpm")

        If vData.Rows.Count > 0 Then

            ' Existing rows are fetched only from the oldest newer version upward, which is the
            ' range the matching loop below needs.
            vSql = " SELECT * FROM proupdate WHERE p_yoyangkiho = '" & MySqlHelper.EscapeString(WKSREC(1).Yoyangno & "") & "' "
            vSql = vSql & " AND p_version >='" & MySqlHelper.EscapeString(vData.Rows(0).Item("vl_version") & "") & "' "
            uData = My_SELECT(sCon, vSql, "cpm")

            For Each ddR As DataRow In vData.Rows
                ' A version counts as missing until a proupdate row with the same p_version is
                ' found. When uData is empty, every newer version is inserted.
                missing = True
                If uData.Rows.Count > 0 Then
                    For Each dr As DataRow In uData.Rows
                        If ddR.Item("vl_version") = dr.Item("p_version") Then
                            missing = False
                            Exit For
                        End If
                    Next
                End If
                If missing = True Then
                    iSql = " REPLACE INTO proupdate (p_yoyangkiho, p_sangho, p_version) "
                    iSql = iSql & "VALUES ('" & MySqlHelper.EscapeString(WKSREC(1).Yoyangno & "") & "', '" & MySqlHelper.EscapeString(WKSREC(1).SangHo & "") & "', '"
                    iSql = iSql & MySqlHelper.EscapeString(ddR.Item("vl_version") & "") & "' ) "

                    My_EXECUTE(sCon, iSql, "cpm")

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Each non-empty entry in cList is a version passed to the conversion DLL.
    ''' </summary>
    Private Sub ConversionRun(ByVal cList() As String)

        Dim sPath As String
        Dim tPath As String
        Dim tFile As String
        Dim uSql As String
        Dim i As Integer

        sPath = Application.StartupPath & "\" & "update"
        tPath = Application.StartupPath
        tFile = "pelnodexVersionConversion.dll"

        ' The one DLL is moved in once, at the first non-empty entry, before any conversion
        ' starts. Empty entries are skipped in both loops.
        For i = 0 To UBound(cList)
            If cList(i) <> "" Then
                ' If cList has a non-empty entry but update has no DLL, File.Copy throws and no
                ' conversion runs.
                File.Copy(sPath & "\" & tFile, tPath & "\" & tFile, True)
                File.Delete(sPath & "\" & tFile)
                Exit For
            End If
        Next

        ' Entries are converted in index order. setup 00/098 is rewritten after each one, so it
        ' ends up holding the last entry that converted without an exception.
        For i = 0 To UBound(cList)
            If cList(i) <> "" Then

                DllReflection("pelnodexVersionConversion.dll", "clsVersionConversion").versionConversion(cList(i))

                uSql = ""
                uSql = " UPDATE setup SET su_value = '" & MySqlHelper.EscapeString(cList(i) & "") & "' "
                uSql = uSql & " WHERE  su_kwamok = '00' " _
                          & " AND su_no = '098'"
                My_EXECUTE(myCon, uSql, "")

            End If
        Next

    End Sub

    Private Function Server2Con(ByRef sCon As MySqlConnection) As Boolean

        Dim sPort As String
        Dim sUser As String
        Dim sPass As String
        Dim sIp As String
        Dim sConnectString As String

        sPort = "3108"
        sUser = "root"
        sPass = "<password>"
        sIp = "203.0.113.10"
        ' SuClient.ini [Server] points at the vendor server; the values above stay where a key is empty.
        If clientSetupRead("Server", "IP") <> "" Then sIp = clientSetupRead("Server", "IP")
        If clientSetupRead("Server", "PORT") <> "" Then sPort = clientSetupRead("Server", "PORT")
        If clientSetupRead("Server", "ID") <> "" Then sUser = clientSetupRead("Server", "ID")
        If clientSetupRead("Server", "PWD") <> "" Then sPass = clientSetupRead("Server", "PWD")
        sConnectString = "SERVER=" & sIp & ";"
        sConnectString = sConnectString & "PORT=" & sPort & ";"
        sConnectString = sConnectString & "UID=" & sUser & ";"
        sConnectString = sConnectString & "PWD=" & sPass & ";"
        sConnectString = sConnectString & "ALLOW USER VARIABLES=TRUE;"
        Try
            sCon.ConnectionString = sConnectString
            sCon.Open()
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    Private Sub 종료ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 종료ToolStripMenuItem.Click
        ' The tray icon is hidden and disposed before Application.Exit so that it does not stay
        ' behind in the notification area.
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
        Application.Exit()
    End Sub

    Private Sub ComputerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ComputerToolStripMenuItem.Click
        ' The demon timer is paused while the modal frmComputer dialog is open and resumed after
        ' ShowDialog returns.
        Me.tmrDemon.Enabled = False
        Dim comFrm As Form
        comFrm = New frmComputer()
        comFrm.StartPosition = FormStartPosition.CenterParent
        comFrm.ShowDialog()
        Me.tmrDemon.Enabled = True
    End Sub

    ''' <summary>
    ''' Makes sure the local nt table exists, then widens nt_title and adds the columns that
    ''' NoticeSave writes.
    ''' </summary>
    Private Sub NoticeCreate()

        Dim cSql As String

        cSql = " CREATE TABLE If Not EXISTS nt ( "
        cSql = cSql & vbNewLine & " nt_ymd VARCHAR(8) Not NULL, "
        cSql = cSql & vbNewLine & " nt_time VARCHAR(8) Not NULL, "
        cSql = cSql & vbNewLine & " nt_title VARCHAR(255) Default ' ', "
        cSql = cSql & vbNewLine & " nt_neyong TEXT, "
        cSql = cSql & vbNewLine & " nt_gubun CHAR(1) DEFAULT ' ', "
        cSql = cSql & vbNewLine & " nt_exe VARCHAR(60) DEFAULT ' ', "
        cSql = cSql & vbNewLine & " nt_etc1 VARCHAR(60) DEFAULT ' ', "
        cSql = cSql & vbNewLine & " nt_etc2 VARCHAR(60) DEFAULT ' ', "
        cSql = cSql & vbNewLine & " nt_etc3 VARCHAR(60) DEFAULT ' ', "
        cSql = cSql & vbNewLine & " PRIMARY KEY ( nt_ymd, nt_time )) "
        My_EXECUTE(myCon, cSql, "")

        Try
            ' Each ADD ... AFTER nt_exe goes straight after nt_exe, so the columns end up in
            ' reverse order: nt_exe, nt_notice, nt_index, nt_filename, nt_fileetc. This ALTER runs
            ' on every call, and any exception from it is caught and ignored.
            cSql = " ALTER TABLE nt "
            cSql = cSql & vbNewLine & " MODIFY nt_title VARCHAR(255) DEFAULT ' ', "
            cSql = cSql & vbNewLine & " ADD nt_fileetc VARCHAR(255) DEFAULT ' ' AFTER nt_exe, "
            cSql = cSql & vbNewLine & " ADD nt_filename VARCHAR(255) DEFAULT ' ' AFTER nt_exe, "
            cSql = cSql & vbNewLine & " ADD nt_index VARCHAR(1) DEFAULT '0' AFTER nt_exe, "
            cSql = cSql & vbNewLine & " ADD nt_notice TEXT AFTER nt_exe, "
            cSql = cSql & vbNewLine & " ADD INDEX ntIndex1 ( nt_index, nt_ymd, nt_time ) "
            My_EXECUTE(myCon, cSql, "")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs only when both the MariaDB and ODBC server connections succeed. It copies up to 100
    ''' notices into the local nt table, then stores the cs_etc1 value in setup 00/110 and the
    ''' latest asa_endymd in setup 00/100. Both connections are closed at the end.
    ''' </summary>
    Public Sub NoticeSave()

        Dim msCon As MySqlConnection = Nothing
        Dim Ocon As OdbcConnection = Nothing
        Dim cSql As String
        Dim dData As DataTable
        Dim maxYmd As String
        Dim wYmd As String
        Dim wTime As String
        Dim wTitle As String
        Dim wNeyong As String
        Dim wGubun As String
        Dim wFileName As String
        Dim wFileEtc As String
        Dim wExe As String
        Dim wNotice As String
        Dim wIndex As String
        Dim wLocal As String
        Dim wEtc2 As String
        Dim wEtc3 As String
        Dim dSql As String
        Dim cbm2go_plustime As String = ""

        If ServerConnectMariaDB(msCon) = "Y" Then           '원격 DB 접속
            '로컬에서 말고 서버에서 직접 데이타 가져옴

            If ServerConnect(Ocon, "3306", "") = "Y" Then

                Call NoticeCreate()

                ' On an empty table, ifnull returns '' and IsNumeric fails, so the fetch starts
                ' from "20050101".
                cSql = " SELECT ifnull(MAX(nt_ymd),'') AS maxymd FROM nt "
                dData = My_SELECT(myCon, cSql, "")
                If dData.Rows.Count = 0 Then
                    maxYmd = "20050101"
                ElseIf IsNumeric(dData.Rows(0).Item("Maxymd")) = False Then
                    maxYmd = "20050101"
                Else
                    maxYmd = Trim(dData.Rows(0).Item("Maxymd") & "")
                End If
                dData = Nothing

                cSql = " SELECT * FROM nt "
                ' Using >= fetches again the notices from the last stored day. Because the key is
                ' (nt_ymd, nt_time), the delete-then-replace below keeps those repeats from
                ' duplicating rows.
                cSql = cSql & ControlChars.Lf & " WHERE nt_ymd >= '" & maxYmd & "' "
                ' When Local is "M", nt_local values 0 and 2 are taken, otherwise 0 and 1. When
                ' HanbangYn is set, nt_index 3 is added to 0 and 2.
                If UCase(WSREC.Local) = "M" Then
                    cSql = cSql & ControlChars.Lf & " AND nt_local IN ( '0', '2' ) "
                Else
                    cSql = cSql & ControlChars.Lf & " AND nt_local IN ( '0', '1' ) "
                End If
                If WSREC.HanbangYn = True Then
                    cSql = cSql & ControlChars.Lf & " AND ( nt_index = '0' OR nt_index = '2' OR nt_index = '3' ) "
                Else
                    cSql = cSql & ControlChars.Lf & " AND ( nt_index = '0' OR nt_index = '2' ) "
                End If

                ' Sorting newest first before LIMIT keeps the latest 100 notices when the server
                ' has more.
                cSql = cSql & ControlChars.Lf & " ORDER BY nt_ymd DESC "
                cSql = cSql & ControlChars.Lf & " LIMIT 100 "

                dData = My_SELECT(msCon, cSql, "cpm")
                If dData.Rows.Count > 0 Then
                    For Each ddR As DataRow In dData.Rows

                        wYmd = ddR.Item("nt_ymd") & ""
                        wTime = ddR.Item("nt_time") & ""
                        wTitle = Trim(ddR.Item("nt_title") & "")
                        wNeyong = Trim(ddR.Item("nt_neyong") & "")
                        wGubun = Trim(ddR.Item("nt_gubun") & "")
                        wExe = Trim(ddR.Item("nt_exe") & "")
                        wNotice = Trim(ddR.Item("nt_notice") & "")
                        wIndex = Trim(ddR.Item("nt_index") & "")
                        wFileName = Trim(ddR.Item("nt_filename") & "")
                        wFileEtc = Trim(ddR.Item("nt_fileetc") & "")
                        wLocal = Trim(ddR.Item("nt_local") & "")
                        wEtc2 = Trim(ddR.Item("nt_etc2") & "")
                        wEtc3 = Trim(ddR.Item("nt_etc3") & "")

                        dSql = " DELETE FROM nt WHERE "
                        dSql = dSql & vbNewLine & " nt_ymd = '" & MySqlHelper.EscapeString(wYmd) & "'  "
                        dSql = dSql & vbNewLine & " AND nt_time = '" & MySqlHelper.EscapeString(wTime) & "'  "
                        My_EXECUTE(myCon, dSql, "")

                        cSql = " REPLACE INTO nt "
                        ' The local table has no nt_local column, so the remote nt_local value is
                        ' stored in nt_etc1. The order of the values matches this column list.
                        cSql = cSql & vbNewLine & "  ( nt_ymd, nt_time, nt_title, nt_neyong, nt_gubun, nt_exe, nt_notice, nt_index, nt_filename, nt_fileetc, nt_etc1, nt_etc2, nt_etc3 ) "
                        cSql = cSql & vbNewLine & " VALUES ( "
                        ' Free-text fields go through SqlStr, and the short code fields go through
                        ' MySqlHelper.EscapeString.
                        cSql = cSql & vbNewLine & " '" & MySqlHelper.EscapeString(wYmd) & "', '" & MySqlHelper.EscapeString(wTime) & "', '" & SqlStr(wTitle, 0) & "', '" & SqlStr(wNeyong, 0) & "',  "
                        cSql = cSql & vbNewLine & " '" & MySqlHelper.EscapeString(wGubun) & "', '" & MySqlHelper.EscapeString(wExe) & "', '" & SqlStr(wNotice, 0) & "', "
                        cSql = cSql & vbNewLine & " '" & MySqlHelper.EscapeString(wIndex) & "', '" & SqlStr(wFileName, 0) & "', '" & MySqlHelper.EscapeString(wFileEtc) & "', "
                        cSql = cSql & vbNewLine & " '" & MySqlHelper.EscapeString(wLocal) & "', '" & MySqlHelper.EscapeString(wEtc2) & "', '" & MySqlHelper.EscapeString(wEtc3) & "' ) "

                        My_EXECUTE(myCon, cSql, "")

                    Next

                End If

                dData = Nothing

                cSql = " SELECT cs_etc1 FROM cs "
                cSql = cSql & ControlChars.Lf & " WHERE cs_code = '" & MySqlHelper.EscapeString(WKSREC(1).Yoyangno & "") & "' "
                cSql = cSql & ControlChars.Lf & " AND cs_code <> '99999999' "

                ' This lookup and the asa one below use the ODBC connection, not msCon.
                dData = ODBC_SELECT(Ocon, cSql, "cpm")
                If dData.Rows.Count > 0 Then
                    wEtc2 = Trim(dData.Rows(0).Item("cs_etc1") & "")
                    cSql = " UPDATE setup SET "
                    cSql = cSql & vbNewLine & " su_value = '" & MySqlHelper.EscapeString(wEtc2) & "' "
                    cSql = cSql & vbNewLine & " WHERE su_kwamok = '00' "
                    cSql = cSql & vbNewLine & " AND su_no = '110' "
                    My_EXECUTE(myCon, cSql, "")

                End If
                dData = Nothing

                cSql = " SELECT asa_endymd  FROM asa "
                cSql = cSql & ControlChars.Lf & " WHERE asa_code = '" & MySqlHelper.EscapeString(WKSREC(1).Yoyangno & "") & "' "
                cSql = cSql & ControlChars.Lf & " AND asa_code <> '99999999' "
                ' Sorting descending makes row 0 the latest end date.
                cSql = cSql & ControlChars.Lf & " ORDER BY asa_endymd DESC "
                dData = ODBC_SELECT(Ocon, cSql, "cpm")
                If dData.Rows.Count > 0 Then
                    cbm2go_plustime = Trim(dData.Rows(0).Item("asa_endymd") & "")
                End If
                dData = Nothing

                ' This runs even when asa has no row, in which case setup 00/100 is set to an
                ' empty string.
                cSql = " UPDATE setup SET "
                cSql = cSql & vbNewLine & " su_value = '" & MySqlHelper.EscapeString(cbm2go_plustime) & "' "
                cSql = cSql & vbNewLine & " WHERE su_kwamok = '00' "
                cSql = cSql & vbNewLine & " AND su_no = '100' "
                My_EXECUTE(myCon, cSql, "")

                ProgramJungjiCheck(Ocon)

                If msCon.State = ConnectionState.Open Then msCon.Close()
                msCon = Nothing
                If Ocon.State = ConnectionState.Open Then Ocon.Close()
                Ocon = Nothing

            Else
                ' When the ODBC connect fails, only the MariaDB connection is closed and Ocon is
                ' not touched.
                msCon.Close()
            End If
        End If
    End Sub

End Class
