Imports pelnodexModCommon.modCommon
Imports pelnodexDemonCom
Imports System.IO
Imports MySql.Data.MySqlClient

Partial Public Class frmClickDemon

    Public Const httpInstallPath As String = "http://www.installer-host.example/EMR/InstallProgram"

    ''' <summary>
    ''' Acts only when BaseListR.마약류투약내역사용여부.NoUse is False and this computer's name matches an
    ''' entry among indexes 0 to 3 of BaseListR.마약류투약내역조회. It then updates the stored IP, and either
    ''' starts and reports an installed nims-proxy or installs it. The install uses insFile when
    ''' that file exists and a download otherwise. The loop reads those four indexes directly.
    ''' </summary>
    Private Sub PDSModuleInstallCheck()

        Dim nimsProxyInstall As Boolean = False
        Dim IpAddress As String = ""
        Dim Saup As String = ""
        If Not BaseListR.마약류투약내역사용여부.NoUse Then
            If BaseListR.마약류투약내역조회 IsNot Nothing Then
                ' Only the first entry whose 컴퓨터명 equals this computer's name is used. Its IP주소
                ' and 사업자 feed the IP comparison below.
                For i As Integer = 0 To 3
                    If BaseListR.마약류투약내역조회(i).컴퓨터명 <> "" Then
                        If My.Computer.Name = BaseListR.마약류투약내역조회(i).컴퓨터명 Then
                            IpAddress = BaseListR.마약류투약내역조회(i).IP주소
                            Saup = BaseListR.마약류투약내역조회(i).사업자
                            nimsProxyInstall = True
                            Exit For
                        End If
                    End If
                Next i

                If nimsProxyInstall Then

                    ' Either of the two paths counts as installed. When both exist, this fixed
                    ' path is the one launched. It is also the exeFile handed to the install
                    ' routines.
                    Dim serverFile As String = "C:\nims-proxy\nims-proxy.exe"

                    Dim serverNimsFileSecond As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "nims-proxy\nims-proxy.exe")

                    Dim FileExists As Boolean = False

                    If Dir(serverFile) <> "" Or Dir(serverNimsFileSecond) <> "" Then FileExists = True

                    Dim NewIpAddress As String = ComputerIPSeek(My.Computer.Name)
                    If IpAddress <> NewIpAddress Then chgIpAddress(NewIpAddress, Saup)

                    If FileExists Then
                        ' The proxy starts only when no process named nims-proxy is running, so
                        ' repeated checks do not launch a second copy. The Using disposes the
                        ' Process object without waiting for or stopping the program.
                        If Process.GetProcessesByName("nims-proxy").Length = 0 Then

                            Using ifProc As New Process
                                ifProc.StartInfo.FileName = If(Dir(serverFile) <> "", serverFile, serverNimsFileSecond)
                                ifProc.Start()
                            End Using

                        End If

                        ' The status is reported as installed whether the proxy was already
                        ' running or was just started. PDSModuleStatusSend reads the running state
                        ' itself.
                        PDSModuleStatusSend(True)

                    Else
                        ' An existing insFile skips the download entirely.
                        If Dir(insFile) <> "" Then
                            PDSNimsProxyInstall(serverFile)
                        Else

                            NimsProxyInstallHttpDown(serverFile)

                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Fetches the installer that matches the OS bitness into an InstallProgram folder under the
    ''' startup path. It then calls PDSNimsProxyInstall with the same exeFile it was given.
    ''' </summary>
    Private Sub NimsProxyInstallHttpDown(exeFile As String)
        ' 설치 파일 다운로드
        Dim installFileName As String
        ' Is64BitOperatingSystem looks at Windows, not at this process. A 32-bit build on 64-bit
        ' Windows therefore still fetches the _64bit installer.
        If Environment.Is64BitOperatingSystem Then
            installFileName = "마약류투약조회설치(eClick)_64bit.exe"
        Else
            installFileName = "마약류투약조회설치(eClick)_32bit.exe"
        End If

        Dim fileUrl As String = $"{httpInstallPath}/마약류투약조회/{installFileName}"
        Dim folderPath As String = Application.StartupPath & "\InstallProgram\"
        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If

        Dim fileName As String = Path.Combine(folderPath, installFileName)

        ' A failed download is logged and ends the check, as in DrgIntfProgramCheck, so Load goes on.
        IxneNex_HTTPDownLoad(fileUrl, fileName)
        ' This only checks that a file is present, so a file left by an earlier run also passes.
        If Not File.Exists(fileName) Then Exit Sub

        ' 다운로드 완료 후 파일 실행
        PDSNimsProxyInstall(exeFile)

    End Sub

    ''' <summary>
    ''' Writes the IP into bl_etc2 of the baselist row with bl_gubun 'PDS' and bl_code equal to
    ''' Saup. A Nothing argument becomes an empty string before escaping.
    ''' </summary>
    Private Sub chgIpAddress(IpAddress As String, Saup As String)

        Dim qry As String

        qry = " UPDATE baselist SET bl_etc2 = '" & MySqlHelper.EscapeString(If(IpAddress, "")) & "' WHERE bl_gubun = 'PDS' AND bl_code = '" & MySqlHelper.EscapeString(If(Saup, "")) & "' "

        My_EXECUTE(myCon, qry, WSREC.DBDir)

    End Sub

    ''' <summary>
    ''' Runs on a pool thread started by PDSNimsProxyInstall. It runs insFile and waits for it to
    ''' exit. Then it looks for an IFinst27 process whose window title starts with the installer's
    ''' title and polls it every 3 seconds until it is gone. Only after that does it launch exeFile
    ''' and report the module as installed.
    ''' </summary>
    Private Sub InstallAndRun(exeFile As String)

        Using IfProc As New Process
            IfProc.StartInfo.FileName = insFile
            IfProc.Start()
            IfProc.WaitForExit()
        End Using

        ' The lookup happens once, after this pause. A window that appears later is not found, and
        ' the Nothing path of the filter below applies.
        Threading.Thread.Sleep(3000)

        Dim processes As Process() = Process.GetProcessesByName("IFinst27")
        ' A process without a main window has an empty MainWindowTitle, so it never matches.
        Dim targetProcess As Process = processes.Where(Function(x) x.MainWindowTitle.StartsWith("마약류투약조회설치")).FirstOrDefault()

        Try
            ' Id never changes inside the loop. The loop ends only when GetProcessById throws
            ' ArgumentException because that id no longer belongs to a running process. Any other
            ' exception falls to the empty Catch, and exeFile is then not started.
            While targetProcess.Id > 0
                Threading.Thread.Sleep(3000) ' 폴링 간격 (3초)
                Process.GetProcessById(targetProcess.Id)
            End While
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse targetProcess Is Nothing
            ' The installer has exited, whether its window was seen or already gone.
            Process.Start(exeFile)
            ' An exception from Process.Start inside this Catch is not handled by the following
            ' Catch. It leaves the task, and the status send is skipped.
            PDSModuleStatusSend(True)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the port on the calling thread first, then starts InstallAndRun with Task.Run and
    ''' returns at once. PDSModuleInstallCheck therefore finishes while the installer is still
    ''' running.
    ''' </summary>
    Private Function PDSNimsProxyInstall(exeFile As String)

        OpenFireWall(26104)
        ' 비동기 작업 실행
        Task.Run(Sub()
                     InstallAndRun(exeFile)
                 End Sub)

    End Function

    ''' <summary>
    ''' Only when OpenFirewallPort returns False does this run netsh hidden. It waits for netsh to
    ''' exit, so the rule call has completed before the installer task starts.
    ''' </summary>
    Private Sub OpenFireWall(Port As Integer)

        If OpenFirewallPort(Port) = False Then
            Dim ifFirewall = New Process
            With ifFirewall.StartInfo
                .FileName = "netsh"
                ' The rule is named after the port itself. For example, 26104 gives a rule "26104"
                ' allowing inbound TCP on local port 26104 from any remote port.
                .Arguments = $"advfirewall firewall add rule name=""{Port}"" dir=in action=allow protocol=TCP localport={Port} remoteport=any enable=yes" ' Port 번호를 자리에 맞게 입력 
                .WindowStyle = ProcessWindowStyle.Hidden ' 창 숨기기
            End With
            ifFirewall.Start()
            ifFirewall.WaitForExit()
        End If

    End Sub

    ''' <summary>
    ''' Writes the nims-proxy install and run state to cpm.pdsstatus on the server, creating the
    ''' table when INFORMATION_SCHEMA lists none. If any entry has a non-blank 인증키, each entry with
    ''' a 사업자 updates its existing row. Otherwise only the first entry with a 사업자 among indexes 0 to
    ''' 3 gets a full REPLACE. For example, InstallStatus True with nims-proxy.exe running writes
    ''' '1','1', while InstallStatus False always writes '0','0'.
    ''' </summary>
    Private Sub PDSModuleStatusSend(InstallStatus As Boolean)

        Dim Saup As String = ""
        Dim yySangho As String = ""
        Dim yoyangKiho As String = ""

        Dim Computer As String = ""             ' 1,2,3,4 -> 순번? 몇번째 요양기관인지 표시

        Dim InstallYn As String
        Dim RunStatus As String
        Dim RunDate As String
        Dim IpAddress As String
        Dim Test As String
        Dim Use_Check As String

        ' A 14-digit local timestamp stored in pds_chkdatetime.
        RunDate = DateTime.Now.ToString("yyyyMMddHHmmss")


        Dim myConnect As MySql.Data.MySqlClient.MySqlConnection = Nothing

        ' The result of the connect call is not checked here.
        ServerConnectMariaDB(myConnect)

        Dim dbQuery As String

        dbQuery = " SELECT * FROM INFORMATION_SCHEMA.tables 
            WHERE table_schema = 'cpm'
            AND table_name = 'pdsstatus' "

        ' The existence check runs before either branch, so the REPLACE below can write into a
        ' table that TableCreate has just made.
        If My_SELECT(myConnect, dbQuery, "cpm").Rows.Count = 0 Then TableCreate(myConnect, "", "cpm", "pdsstatus")

        If InstallStatus Then
            InstallYn = "1"
            ' RunStatus reflects whether nims-proxy.exe is running at the moment of reporting, not
            ' at the moment it was launched.
            If modMe.ProcessExist("nims-proxy.exe", False) Then
                RunStatus = "1"
            Else
                RunStatus = "0"
            End If
        Else
            InstallYn = "0"
            RunStatus = "0"
        End If

        dbQuery = Nothing

        If BaseListR.마약류투약내역사용여부.NoUse Then
            Use_Check = "1"
        Else
            Use_Check = ""
        End If

        ' Through ?. a Nothing list yields Nothing, which If treats as False, so control goes to
        ' the Else branch.
        If BaseListR.마약류투약내역조회?.Any(Function(x) Not String.IsNullOrWhiteSpace(x.인증키)) Then

            ' UPDATE changes only a row that already matches all four keys. When no row matches,
            ' nothing is written for that entry.
            For k As Integer? = 0 To BaseListR.마약류투약내역조회?.Count - 1 Step 1

                If BaseListR.마약류투약내역조회(k).사업자 <> "" Then
                    Saup = BaseListR.마약류투약내역조회(k).사업자
                    yySangho = WKSREC(Saup).SangHo
                    yoyangKiho = WKSREC(Saup).Yoyangno
                    Computer = BaseListR.마약류투약내역조회(k).컴퓨터명
                    Test = BaseListR.마약류투약내역조회(k).Test

                    dbQuery = $" UPDATE pdsstatus SET 
               pds_install = '{InstallYn}',
               pds_status = '{RunStatus}',
               pds_chkdatetime = '{RunDate}',
               pds_etc1 = '{Use_Check}',
               pds_etc3 = '{MySqlHelper.EscapeString(If(Test, ""))}'
               WHERE
               pds_yoyangkiho = '{MySqlHelper.EscapeString(If(yoyangKiho, ""))}'
               AND pds_computer = '{MySqlHelper.EscapeString(If(Computer, ""))}'
               AND pds_sangho = '{MySqlHelper.EscapeString(If(yySangho, ""))}'
               AND pds_saup = '{MySqlHelper.EscapeString(If(Saup, ""))}' "

                    My_EXECUTE(myConnect, dbQuery, "cpm")

                End If

            Next k

        Else

            ' The loop stops at the first entry with a 사업자, so this branch writes exactly one row
            ' and resets pds_etc1 to pds_etc3 to ''.
            For i As Integer = 0 To 3
                If BaseListR.마약류투약내역조회(i).사업자 <> "" Then
                    Saup = BaseListR.마약류투약내역조회(i).사업자
                    yySangho = WKSREC(Saup).SangHo
                    yoyangKiho = WKSREC(Saup).Yoyangno
                    Computer = BaseListR.마약류투약내역조회(i).컴퓨터명
                    Exit For
                End If
            Next i

            ' REPLACE ... SET deletes any row that collides on a unique key and inserts this one
            ' whole.
            dbQuery = $" REPLACE pdsstatus SET 
             pds_yoyangkiho = '{MySqlHelper.EscapeString(If(yoyangKiho, ""))}',
             pds_computer = '{MySqlHelper.EscapeString(If(Computer, ""))}',
             pds_sangho = '{MySqlHelper.EscapeString(If(yySangho, ""))}',
             pds_saup = '{MySqlHelper.EscapeString(If(Saup, ""))}', 
             pds_install = '{InstallYn}',
             pds_status = '{RunStatus}',
             pds_chkdatetime = '{RunDate}',
             pds_etc1 = '',
             pds_etc2 = '', 
             pds_etc3 = '' "

            My_EXECUTE(myConnect, dbQuery, "cpm")

        End If

        ' The connection is closed only when open.
        If myConnect.State = ConnectionState.Open Then myConnect.Close()
        myConnect = Nothing

    End Sub

    ''' <summary>
    ''' Does nothing when WSREC.Setup179 is "2". The broker counts as current only when
    ''' HIRABroker.exe is dated on or after a cutoff and kmCert.der, if present, is not older than a
    ''' second cutoff. When the broker is not current, it refreshes the installer if needed, then
    ''' backs up hirabroker.ini, stops the broker, runs the installer, records it in SuClient.ini
    ''' and restores the ini. The empty Catch ends the check silently on any failure.
    ''' </summary>
    Private Sub HIRABrokerInstallCheck(Yoyangkiho As String)

        If WSREC.Setup179 = "2" Then Return

        Dim InstallFileName As String = "HIRABROKER20190930"         '현재 배포중인 공개버전과  Sub brokerSetupForm(ByVal sender As Object, ByVal e As System.EventArgs) 함수값도 동일하게 유지
        Dim SUFilePath As String = System.Windows.Forms.Application.StartupPath & "\SuClient.ini"
        Dim brokerFilePath As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\HIRABroker.exe"
        Dim filePath As String = $"{System.Windows.Forms.Application.StartupPath}\{InstallFileName}_eClick.exe"
        Dim cert_kmFilePath As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\kmCert.der"
        Dim BrokerExists As Boolean = False

        If Dir(brokerFilePath) <> "" Then
            ' Fixed-width yyyyMMdd digit strings sort in date order, so the >= string comparison
            ' acts as a date comparison on the last-modified time.
            If Strings.Left(Format(FileDateTime(brokerFilePath), "yyyyMMddHHmmss"), 8) >= "20190228" Then BrokerExists = True
        End If

        ' A missing kmCert.der leaves BrokerExists unchanged. Only an old one clears it.
        If BrokerExists And Dir(cert_kmFilePath) <> "" Then
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(cert_kmFilePath)
            If fi.LastWriteTime.ToString("yyyyMMdd") < "20220105" Then BrokerExists = False
        End If

        Try

            If Not BrokerExists Then

                Dim fileExists As Boolean = System.IO.File.Exists(filePath)

                ' The placeholder is used only when the file is absent, which already triggers the
                ' download through OrElse. It avoids reading the time of a missing file.
                Dim lastWriteTime = If(fileExists, System.IO.File.GetLastWriteTime(filePath).ToString("yyyyMMdd"), "99991231")

                '비정상적인 파일인 경우, 정상 파일로 다운로드 -> 빌드일 20201109080900 경우 다운로드
                If Not fileExists OrElse lastWriteTime < "20220120" Then
                    IxneNex_HTTPDownLoad($"http://www.installer-host.example/EMR/InstallProgram/eClick/{InstallFileName}_eClick.exe", filePath)
                End If

                ' hirabroker.ini is copied to inibackup before the installer runs and copied back
                ' by HIRABrokerIniRecovery afterwards.
                HIRABrokerIniBackup()

                If Process.GetProcessesByName("HIRABroker").Length > 0 Then
                    ' Only the first returned process is killed.
                    Process.GetProcessesByName("HIRABroker")(0).Kill()
                End If

                modMe.ProgramExecute(filePath)

                ' Records the installer name under key "07" of section 설치프로그램 in SuClient.ini.
                IniFile_Write(SUFilePath, "설치프로그램", "07", InstallFileName)
                HIRABrokerIniRecovery()
            End If

            ' BROKERIniSave runs whether or not an install happened. BrokerExists is not
            ' recomputed after an install, so the start condition that follows only launches a
            ' broker that was judged current at the top.
            BROKERIniSave(Yoyangkiho)

            '2022.05.26 DUR BROKER 강제 구동
            If Process.GetProcessesByName("HiraBroker").Length = 0 AndAlso (Dir(brokerFilePath) <> "" And BrokerExists) Then Process.Start(brokerFilePath)

        Catch ex As Exception

        End Try

    End Sub

    '2022.11.23 DUR BROKER ini 백업
    Private Sub HIRABrokerIniBackup()

        ' Creates the dur, HIRABROKER and inibackup folders as needed. When no live ini exists,
        ' nothing is copied and any older backup stays.
        If Not IO.Directory.Exists($"{System.Windows.Forms.Application.StartupPath}\dur") Then IO.Directory.CreateDirectory($"{System.Windows.Forms.Application.StartupPath}\dur")
        Dim durPath As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\"
        If Not IO.Directory.Exists(durPath) Then IO.Directory.CreateDirectory(durPath)

        Dim durPath_copy As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\inibackup\"

        If Not IO.Directory.Exists(durPath_copy) Then IO.Directory.CreateDirectory(durPath_copy)

        Dim Cpmfilename As String = durPath & "hirabroker.ini"

        ' The old backup is deleted first because File.Copy without overwrite throws when the
        ' target exists.
        If System.IO.File.Exists(Cpmfilename) Then
            Dim backupfilepath As String = durPath_copy & "hirabroker.ini"
            If System.IO.File.Exists(backupfilepath) Then System.IO.File.Delete(backupfilepath)
            System.IO.File.Copy(Cpmfilename, backupfilepath)
        End If


    End Sub

    ''' <summary>
    ''' Copies the backup over the live ini, leaving the live ini untouched when no backup exists.
    ''' The backup is kept, so a later recovery restores the same copy.
    ''' </summary>
    Private Sub HIRABrokerIniRecovery()

        If Not IO.Directory.Exists($"{System.Windows.Forms.Application.StartupPath}\dur") Then IO.Directory.CreateDirectory($"{System.Windows.Forms.Application.StartupPath}\dur")
        Dim durPath As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\"
        If Not IO.Directory.Exists(durPath) Then IO.Directory.CreateDirectory(durPath)

        Dim durPath_copy As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\inibackup\"

        If Not IO.Directory.Exists(durPath_copy) Then IO.Directory.CreateDirectory(durPath_copy)

        Dim backupfilepath As String = durPath_copy & "hirabroker.ini"
        If System.IO.File.Exists(backupfilepath) Then
            Dim Cpmfilename As String = durPath & "hirabroker.ini"
            If System.IO.File.Exists(Cpmfilename) Then System.IO.File.Delete(Cpmfilename)
            System.IO.File.Copy(backupfilepath, Cpmfilename)
        End If

    End Sub

    ''' <summary>
    ''' Treats IHiraDur as current only when KSignCASE_C.dll is dated on or after a cutoff,
    ''' kmCert.der (if present) is not older than another cutoff, and IHiraDur.exe exists. When it
    ''' is not current, it refreshes the installer if needed, kills every IHiraDur, runs the
    ''' installer and records it under key "04". When it is current but no IHiraDur runs from the
    ''' eClick path and 타사DUR종료 is set, it kills all IHiraDur processes.
    ''' </summary>
    Private Sub HIRACOMInstallCheck()

        Dim InstallFileName As String = "HIRADURV030181_eClick.exe"         '현재 배포중인 공개버전과  Sub brokerSetupForm(ByVal sender As Object, ByVal e As System.EventArgs) 함수값도 동일하게 유지
        Dim SUFilePath As String = System.Windows.Forms.Application.StartupPath & "\SuClient.ini"
        Dim brokerFilePath As String = System.Windows.Forms.Application.StartupPath & "\dur\IHiraDur\IHiraDur.exe"
        Dim filePath As String = System.Windows.Forms.Application.StartupPath & $"\{InstallFileName}"
        Dim cert_kmFilePath As String = System.Windows.Forms.Application.StartupPath & "\dur\IHiraDur\kmCert.der"
        Dim BrokerExists As Boolean = False

        Dim CasePath As String = $"{System.Windows.Forms.Application.StartupPath}\dur\IHiraDur\KSignCASE_C.dll"
        Dim fi As System.IO.FileInfo = New System.IO.FileInfo(CasePath)
        ' Both the file's existence and its date are required.
        If fi.Exists Then If fi.LastWriteTime.ToString("yyyyMMdd") >= "20221201" Then BrokerExists = True

        If BrokerExists And Dir(cert_kmFilePath) <> "" Then
            Dim fki As System.IO.FileInfo = New System.IO.FileInfo(cert_kmFilePath)
            If fki.LastWriteTime.ToString("yyyyMMdd") < "20220105" Then BrokerExists = False
        End If

        ' Checked last, so a missing exe overrides both date checks.
        If Not System.IO.File.Exists(brokerFilePath) Then BrokerExists = False

        Try
            If BrokerExists = False Then

                Dim fiSU As System.IO.FileInfo = New System.IO.FileInfo(filePath)
                ' The download overwrites an existing older installer.
                If fiSU.Exists = False OrElse fiSU.LastWriteTime.ToString("yyyyMMdd") < "20230404" Then
                    IxneNex_HTTPDownLoad($"http://www.installer-host.example/EMR/InstallProgram/eClick/{InstallFileName}", filePath)
                End If

                '실행중 프로세스 DUR BROKER 종료
                Call KillProcessesByName("IHiraDur")

                modMe.ProgramExecute(filePath)

                IniFile_Write(SUFilePath, "설치프로그램", "04", InstallFileName)

            ElseIf Not getEClickDurProcess("IHiraDur") AndAlso pelnodexModCommon.BaseListData.타사데이터변환.타사DUR종료 Then

                '실행중 프로세스 DUR BROKER 종료
                Call KillProcessesByName("IHiraDur")

            End If

            Exit Sub

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' A failure on one process is ignored, so the remaining ones are still tried.
    ''' </summary>
    Private Sub KillProcessesByName(processName As String)

        Dim processList As Process() = Process.GetProcessesByName(processName)

        For Each proc As Process In processList
            Try
                proc.Kill()
            Catch
                ' 무시
            End Try
        Next

    End Sub

    ''' <summary>
    ''' True when any IHiraDur process has a main module path containing eClick\bin\dur\IHiraDur. A
    ''' process whose MainModule cannot be read is skipped and counts as no match.
    ''' </summary>
    Private Function getEClickDurProcess(processName As String) As Boolean
        Dim processList As Process() = Process.GetProcessesByName(processName)

        For Each proc As Process In processList
            Try
                If InStr(proc.MainModule.FileName, "eClick\bin\dur\IHiraDur") > 0 Then
                    Return True
                End If
            Catch
                ' 무시
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Passes empty credentials, no UI, a 100000 ms timeout and overwrite True. WebException is
    ''' logged with False and any other exception with True. Nothing is rethrown, so callers must
    ''' check whether the file exists.
    ''' </summary>
    Private Sub IxneNex_HTTPDownLoad(address As String, DownFilePath As String)

        Try
            My.Computer.Network.DownloadFile(address, DownFilePath, "", "", False, 100000, True)
        Catch htex As System.Net.WebException
            ErrLog2(htex.ToString, False)
        Catch ex As Exception
            ErrLog2(ex.ToString, True)
        End Try

    End Sub

    ''' <summary>
    ''' REPLACEs the clientstatus row for this computer in cpm. cs_dursystem holds the trimmed
    ''' Setup179. cs_setting and cs_proxyserver are filled only when that value is "1": proxyserver
    ''' is "1" if HIRABroker.exe runs and "2" if not. For example, Setup179 "0" writes '0', '' and
    ''' '0'.
    ''' </summary>
    Private Sub HIRABrokerStatusSend(Yoyangkiho As String, Saup As String)

        Dim qry As String

        Dim myConnect As MySql.Data.MySqlClient.MySqlConnection = Nothing
        Dim yoyangName As String = ""
        Dim brokerInstalled As String
        Dim brokerExists As String
        Dim brokerSetting As String = ""

        ServerConnectMariaDB(myConnect)

        yoyangName = WKSREC(Saup).SangHo
        brokerInstalled = Trim(WSREC.Setup179)   '0 / 1 -> 설정전 / 설정후 , 2->163 설치시만 해당
        brokerExists = "0"

        If Trim(brokerInstalled) = "1" Then
            ' brokerDateSeek gives "" when HIRABroker.exe is missing, so the text then ends in
            ' empty parentheses.
            brokerSetting = $"DUR BROKER 설정완료({brokerDateSeek()})"
            ' The error trap covers only the ProcessExist call and is cleared again before the
            ' REPLACE, so errors there are not redirected.
            On Error GoTo L1
            If modMe.ProcessExist("HIRABroker.exe", False) Then
                brokerExists = "1"
            Else
                brokerExists = "2"
            End If
            On Error GoTo 0
        End If

L0:
        ' cs_etc1 is the database server's current time as 14 digits, not this computer's clock.
        qry = $"
        REPLACE clientstatus SET 
          cs_yoyangkiho = '{MySqlHelper.EscapeString(If(Yoyangkiho, ""))}'
        , cs_computer = '{MySqlHelper.EscapeString(If(COMNAME, ""))}'
        , cs_yoyangname = '{MySqlHelper.EscapeString(If(yoyangName, ""))}'
        , cs_saup = '{MySqlHelper.EscapeString(If(Saup, ""))}'
        , cs_dursystem = '{brokerInstalled}'
        , cs_setting = '{brokerSetting}'
        , cs_proxyserver = '{brokerExists}'
        , cs_etc1 = DATE_FORMAT(now(),'%Y%m%d%H%i%s')
        , cs_etc2 = '2'
        , cs_etc3 = ''
        , cs_etc4 = ''
        , cs_etc5 = ''
        , cs_etc6 = ''
        , cs_etc7 = ''
        , cs_etc8 = ''
        , cs_etc9 = ''
        , cs_etc10 = ''"

        My_EXECUTE(myConnect, qry, "cpm")

        If myConnect.State = ConnectionState.Open Then myConnect.Close()
        myConnect = Nothing

        Exit Sub

' On an error in ProcessExist, the running state is taken from IHiraDur instead, and control
' returns to L0 to write the row anyway.
L1:
        On Error GoTo 0
        If Process.GetProcessesByName("IHiraDur").Length > 0 Then
            brokerExists = "1"
        Else
            brokerExists = "2"
        End If

        GoTo L0

    End Sub

    ''' <summary>
    ''' Returns the yyyyMMdd of HIRABroker.exe's modified time, or "" when the file is absent.
    ''' </summary>
    Private Function brokerDateSeek() As String

        Dim filePath As String = System.Windows.Forms.Application.StartupPath & "\dur\HIRABROKER\HIRABroker.exe"
        Dim dateString As String = ""

        If Dir(filePath) <> "" Then
            dateString = Strings.Left(Format(FileDateTime(filePath), "yyyyMMddHHmmss"), 8)
        End If

        Return dateString
    End Function

    ''' <summary>
    ''' Runs at most once per local calendar day, tracked in the user setting SuClient_UpLoadYmd. It
    ''' uploads the SuClient data unless the server already has it for this computer name. A failed
    ''' connection exits before the date is saved, so the next call retries.
    ''' </summary>
    Private Sub SuClientUpLoad()
        Dim currentDate As String = DateTime.Now.ToString("yyyyMMdd")

        Dim settings As New My.MySettings ' 사용자 설정 인스턴스 생성
        If settings.SuClient_UpLoadYmd <> currentDate Then
            Dim myConnect As MySql.Data.MySqlClient.MySqlConnection = Nothing

            If ServerConnectMariaDB(myConnect) <> "Y" Then Exit Sub

            Dim client As New SuClientDownLoadViewModel(myConnect)
            ' The server record is keyed by the first site's Yoyangno.
            client.LoadYoyangKiho(WKSREC(1).Yoyangno)
            If Not client.SuClientExistsInServerWithComputerName() Then
                client.SuClientSaveToServer(My.Computer.Name)
            End If

            myConnect.Close()
            myConnect.Dispose()
        End If

        settings.SuClient_UpLoadYmd = currentDate ' 업데이트된 업로드 날짜 설정
        settings.Save() ' 설정 저장

    End Sub
End Class
