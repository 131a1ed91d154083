Imports System.Reflection
Imports galvaVo
Imports galvaVo.Controllers
Imports galvaVo.Libs

''' <summary>
''' The daemon's jobs (backups, helper programs, plug-ins, device links, DUR broker, install checks) driven through
''' the daemon's form, controller and logic classes; the stand-ins' log (stubs.log beside the program) shows their calls.
''' Programs a test starts are ended by the test.
''' </summary>
Public Class JobsTests
    ''' <summary>
    ''' The program's start folder; stubs.log, the helper programs and the ini file the tests write
    ''' to are all there.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Application.StartupPath
    Private Shared ReadOnly Ini As String = Dir & "\SuClient.ini"

#Region " helpers "
    ''' <summary>
    ''' Shared by every test in the class; Daemon makes them once, so a test sees the daemon state
    ''' that earlier tests left.
    ''' </summary>
    Private Shared form As frmClickDemon, cont As ClickDemonController

    ''' <summary>The daemon's form with its controller, as the start joins them (made once).</summary>
    Private Shared Function Daemon() As frmClickDemon
        ' The connection is opened on each call, but the form and controller only on the first.
        OpenProgramConnection()
        If form Is Nothing Then
            form = New frmClickDemon
            cont = New ClickDemonController(form)
        End If
        Return form
    End Function

    ''' <summary>
    ''' The current byte length of stubs.log (0 if it is absent), so Logged reads only lines written
    ''' after this point.
    ''' </summary>
    Private Shared Function LogMark() As Long
        Dim file = Path.Combine(Dir, "stubs.log")
        Return If(IO.File.Exists(file), New FileInfo(file).Length, 0)
    End Function

    ''' <summary>
    ''' The stand-ins' log lines since mark that start with prefix (file and member), without their time; waits up to
    ''' waitSeconds for count such lines (programs log a moment after they are started).
    ''' </summary>
    Private Shared Function Logged(mark As Long, prefix As String, Optional count As Integer = 0, Optional waitSeconds As Integer = 15) As List(Of String)
        ' Decodes the bytes from mark as UTF-8, splits on line feeds, and drops the first 20
        ' characters of each line (its time). It returns once count lines match or the wait ends;
        ' with count 0 and waitSeconds 0 it returns at once with whatever is there.
        Dim until = Now.AddSeconds(waitSeconds)
        Do
            Dim bytes = IO.File.ReadAllBytes(Path.Combine(Dir, "stubs.log"))
            Dim lines = Text.Encoding.UTF8.GetString(bytes, CInt(mark), bytes.Length - CInt(mark)).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(l) l.TrimEnd().Substring(20)).Where(Function(l) l.StartsWith(prefix)).ToList()
            If lines.Count >= count OrElse Now > until Then Return lines
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Waits until exactly one process of the name runs and it is not notId; returns its id.</summary>
    Private Shared Function OneRunning(name As String, Optional notId As Integer = 0) As Integer
        ' Polls every 200 ms for 15 seconds, then fails the test with the ids found. Passing the
        ' previous id as notId requires a replacement process.
        Dim until = Now.AddSeconds(15)
        Do
            Dim ids = Process.GetProcessesByName(name).Select(Function(p) p.Id).ToList()
            If ids.Count = 1 AndAlso ids(0) <> notId Then Return ids(0)
            If Now > until Then Assert.Fail(name & " running: " & String.Join(",", ids))
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Waits until no process of the name runs (True) or 10 seconds pass (False).</summary>
    Private Shared Function NoneRunning(name As String) As Boolean
        Dim until = Now.AddSeconds(10)
        Do Until Process.GetProcessesByName(name).Length = 0
            If Now > until Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    ''' <summary>Ends every process of the name and waits until none is left.</summary>
    Private Shared Sub EndAll(name As String)
        ' Kill errors are ignored, since a process may exit on its own first; after 10 seconds the
        ' method returns even if some are left.
        Dim until = Now.AddSeconds(10)
        Do
            Dim ps = Process.GetProcessesByName(name)
            If ps.Length = 0 OrElse Now > until Then Return
            For Each p In ps
                Try
                    p.Kill()
                Catch
                End Try
            Next
            Threading.Thread.Sleep(200)
        Loop
    End Sub

#End Region

    <Fact>
    Public Sub BackupStartsOnceInEachSetHourButNotWhileItRunsNorWithTheNewSetting()
        OpenProgramConnection()
        ' At 14:59:40 it sleeps 35 seconds to 15:00:15, so the set times and the yyyyMMddHH stamps
        ' checked below all fall within one hour.
        If Now.Minute = 59 AndAlso Now.Second > 30 Then Threading.Thread.Sleep(35000) ' the hour must not turn meanwhile
        ' Removes the baselist 16/1 entry, which the end of the test adds as the new backup
        ' setting.
        Exec("DELETE FROM baselist WHERE bl_gubun = '16' AND bl_code = '1'")
        Dim hour = Format(Now, "HH")
        ' Both set times fall in the current hour (at 14:10 they are 1400 and 1430), and both
        ' backup stamps are cleared.
        IniFile_Write(Ini, "백업설정", "02", "1")
        IniFile_Write(Ini, "백업설정", "04", hour & "00")
        IniFile_Write(Ini, "백업설정", "06", hour & "30")
        IniFile_Write(Ini, "백업설정", "backup1", "")
        IniFile_Write(Ini, "백업설정", "backup2", "")
        Dim backup As New BackUpLogic
        Dim mark = LogMark()
        Try
            backup.Backup()
            ' The first call starts backup 1 with ("1", "1") and stamps backup1 with the current
            ' hour.
            Assert.Equal({"cspBackup.exe Main(""1"", ""1"")"}, Logged(mark, "cspBackup.exe Main", 1))
            Assert.StartsWith(Format(Now, "yyyyMMddHH"), IniFile_Read(Ini, "백업설정", "backup1"))
            Dim first = OneRunning("cspbackup")

            backup.Backup() ' backup 1 still runs: backup 2 waits
            Assert.Equal("", IniFile_Read(Ini, "백업설정", "backup2"))
            ' Once backup 1 has ended, the next call starts backup 2 with ("1", "2"), a new
            ' process distinct from the first.
            EndAll("cspbackup")
            backup.Backup()
            Assert.Equal("cspBackup.exe Main(""1"", ""2"")", Logged(mark, "cspBackup.exe Main", 2).Last())
            Assert.StartsWith(Format(Now, "yyyyMMddHH"), IniFile_Read(Ini, "백업설정", "backup2"))
            OneRunning("cspbackup", first)
            EndAll("cspbackup")
            ' Both stamps together, so the next call can be shown to change neither.
            Dim stamps = IniFile_Read(Ini, "백업설정", "backup1") & IniFile_Read(Ini, "백업설정", "backup2")

            backup.Backup() ' both done in this hour
            Assert.Equal(stamps, IniFile_Read(Ini, "백업설정", "backup1") & IniFile_Read(Ini, "백업설정", "backup2"))
            ' backup1 is cleared so the old logic would run again, but with baselist 16/1 present
            ' a new BackUpLogic leaves it empty. After 3 seconds, asking for three launches with
            ' no wait still finds only two.
            IniFile_Write(Ini, "백업설정", "backup1", "")
            SetBaseList("16", "1", "")
            Call New BackUpLogic().Backup() ' the new backup setting takes over
            Assert.Equal("", IniFile_Read(Ini, "백업설정", "backup1"))
            Threading.Thread.Sleep(3000)
            Assert.Equal(2, Logged(mark, "cspBackup.exe Main", 3, 0).Count)
        Finally
            ' Setting "02" and the baselist row are reset, and any backup left running is ended.
            IniFile_Write(Ini, "백업설정", "02", "")
            Exec("DELETE FROM baselist WHERE bl_gubun = '16' AND bl_code = '1'")
            EndAll("cspbackup")
        End Try
    End Sub

    <Fact>
    Public Sub BackupSettingsMenuStartsTheSetupAsTheNewSettingOrTheAnswerSays()
        Dim f = Daemon()
        Exec("DELETE FROM baselist WHERE bl_gubun = '16' AND bl_code = '1'")
        Dim seen As New List(Of String)
        Dim mark = LogMark()
        Try
            ' Without baselist 16/1 the menu asks whether to use the new setting: Yes starts
            ' Main("B") and No starts Main().
            For Each reply In {DialogResult.Yes, DialogResult.No}
                Using answer As New MessageBoxAnswer(reply)
                    Invoke(f, "백업설정ToolStripMenuItem_Click", f, EventArgs.Empty)
                    seen.AddRange(answer.Texts)
                End Using
                ' Waits until as many launches are logged as questions were answered, then ends
                ' the process before the next round.
                Logged(mark, "cspBackup.exe Main", seen.Count)
                EndAll("cspbackup")
            Next
            ' With the new setting present, the menu asks nothing and starts Main("B") directly,
            ' so only two questions are seen.
            SetBaseList("16", "1", "")
            Invoke(f, "백업설정ToolStripMenuItem_Click", f, EventArgs.Empty)
            Assert.Equal({"cspBackup.exe Main(""B"")", "cspBackup.exe Main()", "cspBackup.exe Main(""B"")"}, Logged(mark, "cspBackup.exe Main", 3))
            Assert.Equal({"신규백업설정으로 진행하시겠습니까?", "신규백업설정으로 진행하시겠습니까?"}, seen)
        Finally
            Exec("DELETE FROM baselist WHERE bl_gubun = '16' AND bl_code = '1'")
            EndAll("cspbackup")
        End Try
    End Sub

    <Fact>
    Public Sub BackupLogIsSentOnlyFromTheComputerOfSetup125()
        Daemon()
        Dim mark = LogMark()
        ' Setup 125 holds the computer that sends; the lower-case name still matches this computer
        ' and OTHER-PC does not, so one send is logged. It is read without waiting, so the send is
        ' logged before Backup returns.
        SetSetup("125", COMNAME.ToLower())
        cont.Backup(BackupType.SEND_LOG)
        SetSetup("125", "OTHER-PC")
        cont.Backup(BackupType.SEND_LOG)
        SetSetup("125", "")
        Assert.Equal({"cspBackup.exe clsBackup.BackupLogCpmSendCheck()"}, Logged(mark, "cspBackup.exe clsBackup", 0, 0))
    End Sub

    <Fact>
    Public Sub SocketDaemonKeepsExactlyOneRunningOnItsComputerAndNoneElsewhere()
        Daemon()
        Dim txt = Path.Combine(Dir, "ClickSocketDaemon.txt")
        ' Starts with no daemon running and no status file.
        EndAll("ClickSocketDaemon")
        IO.File.Delete(txt)
        Try
            ' BaseListDataRead reloads the lists after each change; the controller acts on the
            ' reloaded lists.
            SetBaseList("SocketDaemon", "Computer", Environment.MachineName.ToLower())
            BaseListDataRead()
            cont.LoadClickSocketDaemon() ' none runs, no version recorded
            Dim first = OneRunning("ClickSocketDaemon")
            ' The started program writes the status file; its first line is the version, and the
            ' second is read below as the ping line.
            Do Until IO.File.Exists(txt)
                Threading.Thread.Sleep(200)
            Loop
            Dim version = IO.File.ReadAllLines(txt)(0)
            cont.LoadClickSocketDaemon() ' same version, fresh ping: left alone
            Threading.Thread.Sleep(3000)
            Assert.Equal(first, OneRunning("ClickSocketDaemon"))

            ' Writes the given status lines, asks the controller to check, and waits up to 15
            ' seconds until the file changes, which shows a new copy has written it.
            Dim record = Sub(lines As String())
                             IO.File.WriteAllLines(txt, lines)
                             cont.LoadClickSocketDaemon()
                             Dim until = Now.AddSeconds(15)
                             Do While IO.File.ReadAllLines(txt).SequenceEqual(lines) AndAlso Now < until ' until a new copy pings
                                 Threading.Thread.Sleep(200)
                             Loop
                         End Sub
            ' A ping two minutes old makes the controller replace the process: exactly one runs
            ' and its id differs from the first.
            record({version, "Ping=" & Now.AddMinutes(-2).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)})
            Dim second = OneRunning("ClickSocketDaemon", first)
            ' The current ping is kept but a different version is recorded, which also replaces
            ' the running copy.
            record({"Version=0.9.0.0", IO.File.ReadAllLines(txt)(1)}) ' another version recorded
            OneRunning("ClickSocketDaemon", second)

            ' When the entry names another computer, the daemon running here is ended.
            SetBaseList("SocketDaemon", "Computer", "OTHER-PC")
            BaseListDataRead()
            cont.LoadClickSocketDaemon()
            Assert.True(NoneRunning("ClickSocketDaemon"))
        Finally
            Exec("DELETE FROM baselist WHERE bl_gubun = 'SocketDaemon'")
            BaseListDataRead()
            EndAll("ClickSocketDaemon")
        End Try
    End Sub

    <Fact>
    Public Sub KHealthSenderStartsOnlyOnItsDemonComputer()
        Daemon()
        Dim mark = LogMark()
        SetBaseList("K-Health", "Demon", "other-pc")
        cont.SendKHealthData()
        SetBaseList("K-Health", "Demon", COMNAME.ToLower())
        ' Only the call with this computer's name as the Demon entry starts the sender, with
        ' argument "d".
        cont.SendKHealthData()
        Exec("DELETE FROM baselist WHERE bl_gubun = 'K-Health'")
        ' Gives a wrongly started copy time to log before the one expected line is checked.
        Threading.Thread.Sleep(3000)
        Assert.Equal({"pelnodexKHealth.exe Main(""d"")"}, Logged(mark, "pelnodexKHealth.exe", 1))
    End Sub

    <Fact>
    Public Sub MedihomeGatewayStartsOnceWithAClaimCompanySet()
        Dim f = Daemon()
        EndAll("pelnodexMediHome")
        ' The ini values are loaded by setupRead; the baselist change is loaded by
        ' BaseListDataRead.
        IniFile_Write(Ini, "WSREC", "MedihomeUsePC", "Y")
        IniFile_Write(Ini, "WSREC", "MedihomePCgubun", "0")
        setupRead()
        Dim mark = LogMark()
        Try
            SetBaseList("실손보험청구", "CIcorpName", "")
            BaseListDataRead()
            ' With an empty claim company nothing starts; with one set, the gateway starts. A
            ' third check finds it running: the same id stays, and only one Main is logged.
            Invoke(f, "MediHomeServerChk") ' no claim company
            SetBaseList("실손보험청구", "CIcorpName", "보험사")
            BaseListDataRead()
            Invoke(f, "MediHomeServerChk")
            Dim first = OneRunning("pelnodexMediHome")
            Invoke(f, "MediHomeServerChk") ' it runs
            Threading.Thread.Sleep(3000)
            Assert.Equal(first, OneRunning("pelnodexMediHome"))
            Assert.Equal({"pelnodexMediHome.exe Main()"}, Logged(mark, "pelnodexMediHome.exe", 0, 0))
        Finally
            IniFile_Write(Ini, "WSREC", "MedihomeUsePC", "")
            IniFile_Write(Ini, "WSREC", "MedihomePCgubun", "")
            setupRead()
            Exec("DELETE FROM baselist WHERE bl_gubun = '실손보험청구'")
            BaseListDataRead()
            EndAll("pelnodexMediHome")
        End Try
    End Sub

    <Fact>
    Public Sub PlugInDutiesRunOnTheirTicksAndComputers()
        Dim f = Daemon()
        ' Each tick writes the four values into their setups, clears TickRoutine._instance so the
        ' tick does not reuse the object from the previous tick, and runs one timer tick. It then
        ' stops the timer, so the daemon does not tick on its own.
        Dim tick = Sub(notice As String, bohun As String, sampler As String, hospital As String)
                       SetSetup("141", notice)
                       SetSetup("122", bohun)
                       SetSetup("216", bohun)
                       SetSetup("217", sampler)
                       SetSetup("064", hospital)
                       TickRoutine._instance = Nothing
                       Invoke(f, "tmrDemon_Tick", f.tmrDemon, EventArgs.Empty)
                       f.tmrDemon.Enabled = False
                   End Sub
        Dim plugins = {"csp제증명.dll", "cspKicho.dll", "cspBohunDataSampling.dll", "cspConsultExport.dll", "cspHiraDUREngine.dll"}
        Dim mark = LogMark()
        Try
            ' With notice and sampler set to this computer and bohun Y, all five plug-in duties
            ' are logged, in this order.
            tick(COMNAME.ToLower(), "Y", COMNAME.ToLower(), "")
            Assert.Equal({"csp제증명.dll cls제증명.CertificationDistribution()",
                          "cspHiraDUREngine.dll clsHiraDUREngine.HIRADURBackGroundSend(HiraDur.Client, HiraDur.Prescription, HiraDur.ResultSet, """ & COMNAME & """)",
                          "cspKicho.dll clsKicho.drugAutoUpdate()",
                          "cspBohunDataSampling.dll clsBohunDataSampling.bohunDataSampling(Nothing)",
                          "cspConsultExport.dll Main.Initialize()"},
                         Logged(mark, "csp", 0, 0).Where(Function(l) plugins.Any(Function(p) l.StartsWith(p))))
            mark = LogMark()
            ' In both later ticks only 제증명 and ConsultExport are logged. The DUR, Kicho and
            ' sampling duties do not run when notice names another computer, nor does sampling
            ' with bohun N even though the sampler is this computer.
            tick("OTHER-PC", "Y", "OTHER-PC", "Y")
            tick("OTHER-PC", "N", COMNAME, "y")
            Assert.Equal({"csp제증명.dll", "cspConsultExport.dll", "csp제증명.dll", "cspConsultExport.dll"},
                         Logged(mark, "csp", 0, 0).Select(Function(l) l.Split(" "c)(0)).Where(Function(p) plugins.Contains(p)))
        Finally
            For Each no In {"141", "122", "216", "217", "064"}
                SetSetup(no, "")
            Next
        End Try
    End Sub

    <Fact>
    Public Sub DeviceLinksRunOnTheirComputers()
        Daemon()
        Dim mark = LogMark()
        Try
            IniFile_Write(Ini, "WSREC", "ttsYn", "Y")
            SetSetup("146", "Y")
            SetSetup("147", " " & COMNAME.ToLower())
            ' Four calls with changing settings log only one broadcast and one baselist search;
            ' the last call follows setupRead after ttsYn is cleared.
            cont.TtsVoiceSpeak()
            SetSetup("147", "OTHER-PC")
            cont.TtsVoiceSpeak()
            SetSetup("146", "c")
            cont.TtsVoiceSpeak()
            IniFile_Write(Ini, "WSREC", "ttsYn", "")
            setupRead()
            cont.TtsVoiceSpeak()

            ' The first entry is not cleared before the second pair, so each link's own entry
            ' names this computer exactly once. Each link runs once in four calls: only when its
            ' own entry names this computer.
            For Each pair In {({"신장계혈압계연동", "신장계혈압계연동"}), ({"검안실", "WorkList"})}
                SetBaseList(pair(0), pair(1), COMNAME.ToLower())
                cont.신장계혈압계연동()
                cont.OpticDataToInput()
                SetBaseList(pair(0), pair(1), "OTHER-PC")
                cont.신장계혈압계연동()
                cont.OpticDataToInput()
            Next
            Assert.Equal({"galvaVoDevices.dll TtsLogic.TtsBroadCast("""")",
                          "galvaVoDevices.dll TtsLogic.TtsBaselistSearch(""" & COMNAME & """)",
                          "galvaVoDevices.dll cls신장계혈압계연동.신장계혈압계연동()",
                          "galvaVoDevices.dll OpticInputService.OpticDataToInput(일위대)"}, Logged(mark, "galvaVoDevices.dll", 0, 0))
        Finally
            IniFile_Write(Ini, "WSREC", "ttsYn", "")
            SetSetup("146", "")
            SetSetup("147", "")
            Exec("DELETE FROM baselist WHERE bl_gubun IN ('신장계혈압계연동', '검안실')")
        End Try
    End Sub

    <Fact>
    Public Sub DurBrokerSettingWritesTheSiteSetupsTheIniFilesAndTheStatus()
        Dim f = Daemon()
        Dim argsField = GetType(frmClickDemon).GetField("Args", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim durIni = Dir & "\dur\IHiraDur\Ihiradur.ini"
        ' The DUR ini files are written into this folder, so it must exist first.
        Directory.CreateDirectory(Path.Combine(Dir, "dur", "IHiraDur")) ' the installed DUR client's folder
        For Each site In {"01", "02", "03"}
            ' Sites 01 and 02 share one Yoyangno and site 03 has another; 067 and 068 start empty
            ' on all three.
            Exec("REPLACE INTO setup (su_kwamok, su_no, su_value) VALUES (@p0, 'Yoyangno', @p1), (@p0, 'SangHo', '의원'), (@p0, '067', ''), (@p0, '068', '')",
                 site, If(site = "03", "22222222", "11111111"))
        Next
        Exec("DELETE FROM cpm.clientstatus")
        comIP = ComputerIPSeek(COMNAME)
        SetSetup("178", "Y")
        SetSetup("179", "1")
        ' The 067 and 068 values of the three sites in site and key order, six values joined by
        ' commas.
        Dim site067 = Function() String.Join(",", Rows("SELECT su_value FROM setup WHERE su_kwamok IN ('01', '02', '03') AND su_no IN ('067', '068') ORDER BY su_kwamok, su_no").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Try
            ' No durstart argument, or setup 181 "5" or "x", writes nothing: all six values stay
            ' empty.
            For Each badStart In {({"galvaVo.exe"}, "1"), ({"galvaVo.exe", "durstart"}, "5"), ({"galvaVo.exe", "durstart"}, "x")}
                argsField.SetValue(f, badStart.Item1)
                SetSetup("181", badStart.Item2)
                Invoke(f, "HIRABROKERSetting", True)
            Next
            Assert.Equal(",,,,,", site067())

            argsField.SetValue(f, {"galvaVo.exe", "durstart"})
            SetSetup("181", "1")
            Dim mark = LogMark()
            Invoke(f, "HIRABROKERSetting", False)
            ' Sites 01 and 02 get this computer's IP and port 10001 in 067 and 068; site 03, with
            ' the other Yoyangno, stays empty.
            Assert.Equal($"{comIP},10001,{comIP},10001,,", site067())
            Assert.Equal({"pelnodexSetupRead.dll clsSetupread.saupsetupRead"}, Logged(mark, "pelnodexSetupRead.dll", 0, 0).Select(Function(l) l.Split("("c)(0)))
            Assert.Equal({"1", comIP, "10001", "1", "5"}, {IniFile_Read(durIni, "Broker", "Broker"), IniFile_Read(durIni, "Broker", "BRO_Host1"), IniFile_Read(durIni, "Broker", "BRO_Port1"),
                         IniFile_Read(durIni, "Option", "Standard_Result_Window"), IniFile_Read(Dir & "\dur\IHiraDur\Sched.Ini", "SendDur", "RetryCycle")})
            ' The status row for Yoyangno 11111111 records this computer, the site name, the
            ' settings and a completed broker setting.
            Dim status = Rows("SELECT cs_computer, cs_yoyangname, cs_saup, cs_dursystem, cs_setting, cs_proxyserver FROM cpm.clientstatus WHERE cs_yoyangkiho = '11111111'")
            Assert.Equal({COMNAME, "의원", "1", "1", "DUR BROKER 설정완료()", "2"}, status.Rows(0).ItemArray)

            ' With setup 179 at 2, Broker becomes 0, the host is cleared, and the status row shows
            ' 2, an empty setting and 0.
            SetSetup("179", "2") ' broker off
            Invoke(f, "HIRABROKERSetting", True)
            Assert.Equal({"0", ""}, {IniFile_Read(durIni, "Broker", "Broker"), IniFile_Read(durIni, "Broker", "BRO_Host1")})
            Assert.Equal({"2", "", "0"}, Rows("SELECT cs_dursystem, cs_setting, cs_proxyserver FROM cpm.clientstatus").Rows(0).ItemArray)
        Finally
            For Each no In {"178", "179", "181"}
                SetSetup(no, "")
            Next
            Exec("DELETE FROM setup WHERE su_kwamok IN ('01', '02', '03')")
            setupRead()
            Directory.Delete(Path.Combine(Dir, "dur"), True)
        End Try
    End Sub

    <Fact>
    Public Sub InstallChecksAtLoadReturnWithTheirFilesAbsent()
        Dim f = Daemon()
        ' The drug-report proxy is to run on this computer (PDS list); its installer is neither here nor downloadable.
        SetBaseList("PDS", "1", Environment.MachineName)
        BaseListDataRead()
        GetType(frmClickDemon).GetField("insFile", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, Dir & "\InstallProgram\마약류투약조회설치(eClick)_64bit.exe")
        IniFile_Write(Ini, "설치프로그램", "03", "")
        Try
            ' Each check returns without running an installer, so install keys 03, 04 and 07 stay
            ' empty.
            Invoke(f, "HIRACOMInstallCheck")
            Invoke(f, "HIRABrokerInstallCheck", "11111111")
            Invoke(f, "PDSModuleInstallCheck")
            Invoke(f, "DrgIntfProgramCheck")
            Invoke(f, "hiraCryptCheck")
            Invoke(f, "JagukInstall")
            ' No installer ran, so none is recorded as installed.
            Assert.Equal({"", "", ""}, {"03", "04", "07"}.Select(Function(k) IniFile_Read(Ini, "설치프로그램", k)))

            ' Once the drug-report proxy's installer has run and its window is gone, the proxy starts.
            GetType(frmClickDemon).GetField("insFile", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, Path.Combine(Dir, "pelnodexUpdate.exe"))
            ' insFile now names a program that exists in the start folder; after it runs, the
            ' KHealth program given to InstallAndRun starts and logs Main().
            Dim mark = LogMark()
            Try
                Invoke(f, "InstallAndRun", Path.Combine(Dir, "pelnodexKHealth.exe"))
            Catch ' The status send that follows asks WMI whether the proxy runs: Windows only.
            End Try
            Assert.Equal({"pelnodexKHealth.exe Main()"}, Logged(mark, "pelnodexKHealth.exe", 1))
        Finally
            ' Cleanup removes the PDS entry and any folder the checks created.
            Exec("DELETE FROM baselist WHERE bl_gubun = 'PDS'")
            BaseListDataRead()
            For Each d In {"dur", "InstallProgram"}
                If Directory.Exists(Path.Combine(Dir, d)) Then Directory.Delete(Path.Combine(Dir, d), True)
            Next
        End Try
    End Sub
End Class
