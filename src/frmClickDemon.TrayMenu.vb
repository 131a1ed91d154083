' Runs the tray-resident daemon form: a right-click on the tray icon opens a context menu whose
' items open settings, run a settings backup or show messages, while the form itself stays hidden.
' Private helpers copy client-version rows from one MySQL connection to another (throttled by a
' timestamp in SuClient.ini), launch installers when a component or an INI marker is missing, and
' post medihome settings as JSON over HTTP. The helpers share the INI file beside the executable
' and the WKSREC records.
Imports pelnodexModels
Imports MySql.Data.MySqlClient
Imports System.Security.AccessControl
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports DevComponents.Editors
Imports DevComponents.Editors.IntegerInput
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.modControls
Imports pelnodexModCommon.CommonFunction
Imports pelnodexMiddleware.Helpers
Imports galvaVo.Controllers
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class frmClickDemon

    Private Sub clientVersionUpdate()
        ' timePerTimeSeek reads the same SuClient.ini key that is written near the end, so this
        ' sync only proceeds when it returns True for that stored time and the arguments 1 and
        ' "h".
        If timePerTimeSeek(Application.StartupPath, "SuClient.ini", "Update Setting", "Client Version Update Time", 1, "h") = False Then
            Exit Sub
        End If

        Dim i As Integer
        Dim strUpd As String
        Dim strClientComputer As String
        Dim strversion As String
        Dim strGetupdateDate As String
        Dim strGetuname As String
        Dim strSetversion As String
        Dim dtClientList As DataTable
        Dim i_세부사업_번호 As String
        Dim strYoyangNo As String

        Dim myConClient2 As MySqlConnection = Nothing

        i_세부사업_번호 = doctorFirstSaupSeek(Format(Today, "yyyyMMdd"))
        strYoyangNo = Trim(WKSREC(i_세부사업_번호).Yoyangno)

        ' Each listed Yoyangno code exits before any connection is opened; every other value falls
        ' through to the sync.
        Select Case Trim(strYoyangNo)
            Case "10000001"
                Exit Sub
            Case "10000002"
                Exit Sub
            Case "10000003"
                Exit Sub
            Case "10000011"
                Exit Sub
            Case "10170068"
                Exit Sub
            Case "99100001"
                Exit Sub
            Case "99999999"
                Exit Sub
            Case Else

        End Select

        If Server2Con(myConClient2) = True Then
            ' From here any runtime error jumps to VersionUpdateERROR, skipping the INI timestamp
            ' write but still closing myConClient2.
            On Error GoTo VersionUpdateERROR
            ' Rows with puc_etc1 = '1' are already copied and are excluded, so each run only
            ' handles pending rows.
            strUpd = " SELECT * FROM proupdateclient "
            strUpd = strUpd & vbLf & " WHERE puc_etc1 <> '1' "
            strUpd = strUpd & vbLf & " ORDER BY puc_version ASC, puc_computername ASC  "
            ' The pending rows are read through myCon, while the REPLACE below goes through
            ' myConClient2.
            dtClientList = My_SELECT(myCon, strUpd, "")
            If dtClientList.Rows.Count > 0 Then
                For Each iRow As DataRow In dtClientList.Rows
                    ' Keeps the tray icon and menu responsive while the loop performs one or more
                    ' queries per row.
                    Application.DoEvents()

                    strClientComputer = Trim(iRow("puc_computername") & "")
                    strversion = Trim(iRow("puc_version") & "")
                    strGetupdateDate = Trim(iRow("puc_date") & "")
                    strGetuname = Trim(iRow("puc_uname") & "")
                    strSetversion = Trim(iRow("puc_convversion") & "")

                    ' REPLACE INTO means running this again for the same key overwrites the row
                    ' instead of failing on a duplicate.
                    strUpd = " REPLACE INTO proupdateclient "
                    strUpd = strUpd & vbCrLf & " ( pul_yoyangkiho, pul_computername, pul_version, pul_date, pul_uname, pul_convversion, pul_etc1, pul_etc2, pul_etc3 ) "
                    strUpd = strUpd & vbCrLf & " VALUES ( "
                    strUpd = strUpd & vbCrLf & " '" & MySqlHelper.EscapeString(strYoyangNo) & "', '" & MySqlHelper.EscapeString(strClientComputer) & "', '" & MySqlHelper.EscapeString(strversion) & "', '" & MySqlHelper.EscapeString(strGetupdateDate) & "', '" & MySqlHelper.EscapeString(strGetuname) & "', '" & MySqlHelper.EscapeString(strSetversion) & "', '', '', '' ) "

                    My_EXECUTE(myConClient2, strUpd, "cpm")

                    ' The source row is flagged only after the copy has executed, so an error on
                    ' the copy leaves it unflagged and it is picked up again by a later run.
                    strUpd = " UPDATE proupdateclient SET "
                    strUpd = strUpd & vbCrLf & " puc_etc1 = '1' "
                    strUpd = strUpd & vbCrLf & " WHERE puc_computername = '" & MySqlHelper.EscapeString(strClientComputer) & "' "
                    strUpd = strUpd & vbCrLf & " AND puc_version = '" & MySqlHelper.EscapeString(strversion) & "' "

                    My_EXECUTE(myCon, strUpd, "")
                Next
            End If
            dtClientList = Nothing
            ' Records the server time so the next timePerTimeSeek check measures from this run;
            ' the format pattern inserts date and time separators into a 14-digit numeric value.
            IniFile_Write(String.Concat(Application.StartupPath, "\SuClient.ini"), "Update Setting", "Client Version Update Time", Format(ServerTimeSeek(), "0000-00-00 00:00:00"))
' Reached both by normal fall-through and by an error jump, so the connection cleanup runs on both
' paths.
VersionUpdateERROR:
            If myConClient2.State = ConnectionState.Open Then
                myConClient2.Close()
            End If
            myConClient2 = Nothing
            On Error GoTo 0
        End If
    End Sub
    Private Sub hiraCryptCheck()
        Dim platform As String
        Dim szFn As String

        szFn = Application.StartupPath & "\HIRACryptInstall.exe"

        ' Dir returns an empty string when the installer is absent; the installer is started only
        ' when it exists and hiraCryptExist reports False.
        If Dir(szFn) = "" Then
        Else
            If hiraCryptExist() Then
            Else
                Process.Start(szFn)
            End If
        End If
    End Sub

    Private Function hiraCryptExist() As Boolean
        Dim platform As String
        Dim platformPath As String
        Dim platformFn As String

        ' Looks in syswow64 first, then system32; either location that passes the checks is
        ' enough.
        platform = Environ("windir")
        platformPath = platform & "\syswow64"
        If System.IO.Directory.Exists(platformPath) Then
            platformFn = platformPath & "\IndvInfmCrypto.dll"

            If System.IO.File.Exists(platformFn) Then
                ' Compares the yyyyMMdd prefix of the DLL's timestamp with a fixed cutoff as
                ' strings, which orders correctly because both are eight fixed-width digits; an
                ' older file counts as absent.
                If Strings.Left(Format(FileDateTime(platformFn), "yyyyMMddHHmmss"), 8) >= "20161008" Then
                    Return True
                End If
            End If
        End If

        platformPath = platform & "\system32"
        If System.IO.Directory.Exists(platformPath) Then
            platformFn = platformPath & "\IndvInfmCrypto.dll"

            If System.IO.File.Exists(platformFn) Then
                If Strings.Left(Format(FileDateTime(platformFn), "yyyyMMddHHmmss"), 8) >= "20161008" Then
                    Return True
                End If
            End If
        End If


        Return False
    End Function

    Private Sub JagukInstall()
        Dim strClientConn As String
        Dim strinstallName As String

        Dim strjagukInstallFile As String

        strClientConn = String.Concat(Application.StartupPath, "\SuClient.ini")
        ' The value under key 03 acts as an install marker: empty means the installer has not been
        ' run yet.
        strinstallName = IniFile_Read(strClientConn, "설치프로그램", "03")

        strjagukInstallFile = Application.StartupPath & "\의료급여자격관련설치V1.206_eClick.exe"

        If strinstallName.Trim() = "" Then
            ' If ProgramExecute throws, the exception is swallowed before the marker is written,
            ' so the installer is tried again on the next call.
            Try
                strinstallName = "의료급여자격관련설치V1.206"
                Call ProgramExecute(strjagukInstallFile)
                Call IniFile_Write(strClientConn, "설치프로그램", "03", strinstallName)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub frmClickDemon_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Hides the form on first display; together with ShowInTaskbar False the daemon shows only
        ' its tray icon.
        Me.Visible = False
    End Sub

    Private Sub 백업설정ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 백업설정ToolStripMenuItem.Click
        Cont.Backup(BackupType.SETTING)
    End Sub

    Private Sub NotifyIcon1_MouseUp(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' The hidden form is shown and activated before the menu opens at the cursor, so the
            ' context menu opens from an active window.
            Me.Show()
            Activate()
            MenuStrip.Show(Cursor.Position)
        End If
    End Sub

    Private Sub 설정_Click(sender As Object, e As EventArgs) Handles 설정.Click
        ' Restores frmSetting to normal size in case it was left minimized, then brings it
        ' forward.
        frmSetting.WindowState = FormWindowState.Normal
        frmSetting.Activate()
        frmSetting.Show()
    End Sub

    Private Sub tsmi쪽지_Click(sender As Object, e As EventArgs) Handles tsmi쪽지.Click
        Cont.ShowMessage()
    End Sub

    Private Sub PostMedihomeData()
        ' Uses the first WKSREC entry as the hospital id in the URL; an empty id ends the call
        ' before anything is sent.
        Dim hospId As String = WKSREC(1).Yoyangno

        If hospId = "" Then Exit Sub

        Dim client As New HttpClient()

        Dim url As String = $"https://log.service.example/api/app/setting-record/{hospId}"

        Dim password As String = "YOUR_HEADER_SECRET"
        ' The header value is the fixed string encoded as UTF-8 bytes and then Base64.
        Dim encoded As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(password))

        client.DefaultRequestHeaders.Add("X-Click-Header", encoded)

        Dim setting As MedihomeSettingInfo = GetMedihomeInfo()
        ' When GetMedihomeInfo yields no use value, nothing is posted.
        If setting.use Is Nothing Then Exit Sub

        ' The nested anonymous object serializes as {"medihome": {...}}, with JSON property names
        ' taken from these member names.
        Dim values = New With {
            .medihome = New With {
                .use = setting.use,
                .smsType = setting.smsType,
                .gatewayIp = setting.gatewayIp,
                .requestSms = setting.requestSms,
                .companyName = setting.companyName,
                .gatewayPort = setting.gatewayPort,
                .gatewayDrive = setting.gatewayDrive,
                .gatewaySport = setting.gatewaySport,
                .introduction = setting.introduction,
                .waitingCount = setting.waitingCount,
                .waitingMinutes = setting.waitingMinutes,
                .reservationHours = setting.reservationHours,
                .useDirectSendButton = setting.useDirectSendButton,
                .useMiddlePayment = setting.useMiddlePayment,
                .reservationDeptCode = setting.reservationDeptCode,
                .requestSmsDefaultPrice = setting.requestSmsDefaultPrice
            }
        }

        Dim json = JsonConvert.SerializeObject(values)

        Dim data = New StringContent(json, System.Text.Encoding.UTF8, "application/json")

        ' Result blocks the calling thread until the POST completes; an exception from the request
        ' propagates to the caller.
        Dim response As HttpResponseMessage = client.PostAsync(url, data).Result
    End Sub

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components owns the NotifyIcon, context menu and timer, so disposing it removes the tray
        ' icon along with the form.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form 디자이너에 필요합니다.

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClickDemon))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ComputerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.백업설정ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.설정 = New System.Windows.Forms.ToolStripMenuItem()
        Me.종료ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrDemon = New System.Windows.Forms.Timer(Me.components)
        Me.tsmi쪽지 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "eClick 데몬"
        Me.NotifyIcon1.Visible = True
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmi쪽지, Me.ComputerToolStripMenuItem, Me.백업설정ToolStripMenuItem, Me.설정, Me.종료ToolStripMenuItem})
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(181, 136)
        '
        'ComputerToolStripMenuItem
        '
        Me.ComputerToolStripMenuItem.Name = "ComputerToolStripMenuItem"
        Me.ComputerToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ComputerToolStripMenuItem.Text = "컴퓨터등록"
        '
        '백업설정ToolStripMenuItem
        '
        Me.백업설정ToolStripMenuItem.Name = "백업설정ToolStripMenuItem"
        Me.백업설정ToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.백업설정ToolStripMenuItem.Text = "백업설정"
        '
        '설정
        '
        Me.설정.Name = "설정"
        Me.설정.Size = New System.Drawing.Size(180, 22)
        Me.설정.Text = "설정"
        '
        '종료ToolStripMenuItem
        '
        Me.종료ToolStripMenuItem.Name = "종료ToolStripMenuItem"
        Me.종료ToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.종료ToolStripMenuItem.Text = "종료"
        '
        'tmrDemon
        '
        '
        'tsmi쪽지
        '
        Me.tsmi쪽지.Name = "tsmi쪽지"
        Me.tsmi쪽지.Size = New System.Drawing.Size(180, 22)
        Me.tsmi쪽지.Text = "쪽지"
        '
        'frmClickDemon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(312, 161)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmClickDemon"
        Me.ShowInTaskbar = False
        Me.Text = "eClick Demon"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.MenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
