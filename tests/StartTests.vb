Imports galvaVo
Imports galvaVo.Libs

''' <summary>The start and this computer's identity, registration, heartbeat and exit.</summary>
Public Class StartTests
    Private Shared ReadOnly Ini As String = Application.StartupPath & "\SuClient.ini"

    ''' <summary>The clinic rows the identity reads: stations 02 and 03 with their wards (bsbase index 2).</summary>
    Private Shared Sub Stations()
        Exec("DELETE FROM bsbase")
        Exec("INSERT INTO bsbase (bsb_index, bsb_station, bsb_ward, bsb_stationname) VALUES
              ('1','02','','2병동'), ('1','03','','3병동'), ('2','02','201',''), ('2','02','202',''), ('2','03','301','')")
    End Sub

    Private Shared Sub ComputerRow(bigo As String, ip As String)
        Exec("DELETE FROM computer")
        Exec("INSERT INTO computer (computer_name, computer_bigo, computer_ip) VALUES (@p0, @p1, @p2)", Environment.MachineName.ToUpper(), bigo, ip)
    End Sub

    <Fact>
    Public Sub DaemonStartsWhenTheDatabaseComesUpLateAndItsFirstTickRegistersTheComputer()
        OpenProgramConnection()
        Stations()
        ComputerRow("11020304", "10.9.9.9")
        ' Every install check of Load runs, with its files absent: HIRA DUR (064 not Y), HIRA crypto (237 H),
        ' medical-aid installer (ini 77), PDS proxy (a PDS row naming this computer), DRG (always).
        SetSetup("064", "N") : SetSetup("180", "") : SetSetup("237", "H")
        SetBaseList("PDS", "01", Environment.MachineName)
        IniFile_Write(Ini, "0002", "77", "Y")

        Dim form = Global.galvaVo.My.MyProject.Forms.frmClickDemon
        Dim controller As New Controllers.ClickDemonController(form)

        ' The database is down at the start: Load waits until the 10-second retry connects.
        Dim port = IniFile_Read(Ini, "0002", "03")
        IniFile_Write(Ini, "0002", "03", "1")
        myCon.Close()
        Dim started = Now
        Dim comesUp As New Timer With {.Interval = 2000}
        AddHandler comesUp.Tick, Sub()
                                     comesUp.Stop()
                                     IniFile_Write(Ini, "0002", "03", port)
                                 End Sub
        comesUp.Start()
        Try
            form.Show()
        Finally
            IniFile_Write(Ini, "0002", "03", port)
            IniFile_Write(Ini, "0002", "77", "")
            Exec("DELETE FROM baselist WHERE bl_gubun = 'PDS'")
        End Try
        Application.DoEvents()

        Assert.True(Field(form, "FormLoad"))
        Assert.InRange((Now - started).TotalSeconds, 9, 20)
        Assert.Equal(ConnectionState.Open, myCon.State)
        Assert.Equal(Environment.MachineName.ToUpper(), COMNAME)
        Assert.Equal("11", modMe.userBu)
        Assert.Equal({"02", "03", "04"}, modMe.userPart)
        Assert.Equal("'201', '202', '301'", modMe.stationSql)
        Assert.True(form.tmrDemon.Enabled)
        Assert.False(form.Visible)

        ' The first tick registers this computer (ComputerAdd): IP and versions as the helpers give them here.
        form.tmrDemon.Enabled = False
        TickRoutine._instance = Nothing
        Invoke(form, "tmrDemon_Tick", form.tmrDemon, EventArgs.Empty)
        form.tmrDemon.Enabled = False
        Dim row = Rows("SELECT * FROM computer").Rows.Cast(Of DataRow).Single()
        Assert.Equal("11020304", row("computer_bigo"))
        Assert.Equal(ComputerIPSeek(COMNAME), row("computer_ip"))
        Assert.Equal(getMACAddressFromIP(ComputerIPSeek(COMNAME)), row("computer_etc2"))
        Assert.Equal(CsWindow.FrameWork.GetVersionText(True), row("computer_framework"))
        Assert.False(TickRoutine.Instance.OnlyFirstLoading())
    End Sub
    <Fact>
    Public Sub IdentityReadsTheDepartmentOfThisComputersRow()
        OpenProgramConnection()
        Stations()
        Dim form = Global.galvaVo.My.MyProject.Forms.frmClickDemon

        ComputerRow("1100", "")
        Invoke(form, "BuseSeekFromComname")
        Assert.Equal("11", modMe.userBu)
        Assert.Equal({"", "", ""}, modMe.userPart)
        Assert.Equal("00", modMe.stationSql)

        ComputerRow("0601", "")
        Invoke(form, "BuseSeekFromComname")
        Assert.Equal("06", modMe.userBu)
        Assert.Equal({"01", "", ""}, modMe.userPart)

        ' No row for this computer: everything stays as it was.
        Exec("DELETE FROM computer")
        Invoke(form, "BuseSeekFromComname")
        Assert.Equal("06", modMe.userBu)
        Assert.Equal("01", modMe.userPart(0))
        Assert.Equal("00", modMe.stationSql)
    End Sub

    <Fact>
    Public Sub ComputerAddInsertsThisComputerOnceThenUpdatesOnlyItsAddressAndVersions()
        OpenProgramConnection()
        ComNameSeek()
        Dim form = Global.galvaVo.My.MyProject.Forms.frmClickDemon
        ' comIP as Load sets it on a clinic PC: this computer's network address, whose interface has a MAC.
        modMe.comIP = (From n In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                       From u In n.GetIPProperties().UnicastAddresses
                       Where u.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(u.Address)
                       Select ip = u.Address.ToString()).FirstOrDefault()
        Dim mac = getMACAddressFromIP(modMe.comIP)
        Dim build = "", versionName = ""
        Dim winVersion = modMe.getWindowsVersionDetail("", "", build, versionName)

        Exec("DELETE FROM computer")
        Assert.True(Invoke(form, "ComputerAdd"))
        Dim row = Rows("SELECT * FROM computer").Rows.Cast(Of DataRow).Single()
        Assert.Equal({COMNAME, "", "99", modMe.comIP, mac, winVersion, CsWindow.FrameWork.GetVersionText(True), build, versionName},
                     {row("computer_name"), row("computer_uname"), row("computer_bigo"), row("computer_ip"), row("computer_etc2"),
                      row("computer_winversion"), row("computer_framework"), row("computer_buildversion"), row("computer_versionname")})
        Assert.NotEqual("", mac)
        ' Stamped as seen now, so the front desk's list update does not drop it as never seen before its first heartbeat.
        Assert.Matches("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$", row("computer_etc1") & "")

        ' A registered computer whose address changed: only the address, MAC and versions are rewritten.
        Exec("UPDATE computer SET computer_uname = 'NURSE', computer_bigo = '1102', computer_ip = '10.1.1.1', computer_etc2 = '', computer_etc1 = '20250101'")
        Invoke(form, "ComputerAdd")
        row = Rows("SELECT * FROM computer").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"NURSE", "1102", modMe.comIP, mac, "20250101"},
                     {row("computer_uname"), row("computer_bigo"), row("computer_ip"), row("computer_etc2"), row("computer_etc1")})
    End Sub

    <Fact>
    Public Sub HeartbeatStampsTheServerTimeAtMostOnceAnHour()
        OpenProgramConnection()
        ComNameSeek()
        Dim form = Global.galvaVo.My.MyProject.Forms.frmClickDemon
        ComputerRow("99", "")
        Dim now = Value("SELECT DATE_FORMAT(NOW(), '%Y-%m-%d %H:%i')")

        IniFile_Write(Ini, "Update Setting", "Last Computer Time", "")
        Invoke(form, "computerUpdate")
        Assert.StartsWith(now, Value("SELECT computer_etc1 FROM computer"))
        Assert.StartsWith(now, IniFile_Read(Ini, "Update Setting", "Last Computer Time"))

        ' Stamped within the hour: nothing is written.
        Exec("UPDATE computer SET computer_etc1 = ''")
        Invoke(form, "computerUpdate")
        Assert.Equal("", Value("SELECT computer_etc1 FROM computer"))

        IniFile_Write(Ini, "Update Setting", "Last Computer Time", Format(Date.Now.AddMinutes(-61), "yyyy-MM-dd HH:mm:ss"))
        Invoke(form, "computerUpdate")
        Assert.StartsWith(now, Value("SELECT computer_etc1 FROM computer"))
    End Sub

    <Fact>
    Public Sub ExitEndsTheMessageLoopAndTheFormsCleanupDisposesConnectionAndTimers()
        OpenProgramConnection()
        Dim form = Global.galvaVo.My.MyProject.Forms.frmClickDemon
        Dim controller As New Controllers.ClickDemonController(form)
        form.Show()
        Application.DoEvents()
        form.tmrDemon.Enabled = False

        ' The cleanup of FormClosed, which Application.Exit raises on .NET (Mono's Exit closes the forms without it).
        Dim disposed As New List(Of String)
        For Each c As ComponentModel.Component In {myCon, form.tmrDemon, Field(form, "timerConnection")}
            AddHandler c.Disposed, Sub() disposed.Add(c.GetType().Name)
        Next
        Invoke(form, "frmClickDemon_FormClosed", form, New FormClosedEventArgs(CloseReason.ApplicationExitCall))
        Assert.Equal({"Timer", "Timer", "MySqlConnection"}, disposed)

        ' The tray menu 종료: the tray icon is hidden and disposed first (its finalizer would otherwise run after the display
        ' is gone), the form is closed and the thread's message loop (the program's Application.Run) ends.
        Dim trayIconDisposed = False
        AddHandler form.NotifyIcon1.Disposed, Sub() trayIconDisposed = True
        Invoke(form, "종료ToolStripMenuItem_Click", form, EventArgs.Empty)
        Assert.True(trayIconDisposed)
        Assert.False(form.NotifyIcon1.Visible)
        Assert.True(form.IsDisposed)
        Dim fallback As New Timer With {.Interval = 5000}
        Dim loopEnded = True
        AddHandler fallback.Tick, Sub()
                                      loopEnded = False
                                      Application.ExitThread()
                                  End Sub
        fallback.Start()
        Application.Run()
        fallback.Dispose()
        Assert.True(loopEnded)
        OpenProgramConnection()
    End Sub
End Class
