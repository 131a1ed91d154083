Imports System.Text
Imports pelnodexDemonCom.Controllers
Imports pelnodexModels.Cs2002
Imports pelnodexVarSetup.clsVarSetup

''' <summary>The rules of the maker's library (pelnodexModCommon) and of the stand-ins that carry its logic.</summary>
Public Class LibraryTests

    Private Shared Function ColumnPosition(table As String, column As String) As String
        Return Value("SELECT ORDINAL_POSITION FROM information_schema.columns WHERE table_schema = 'cs2002' AND table_name = @p0 AND column_name = @p1", table, column)
    End Function

    ''' <summary>
    ''' Writes keys out of order to check three things: a repeated key is overwritten in place,
    ''' sections keep the order they were first written in with a blank line between them, and the
    ''' file is stored in code page 949 with CRLF line ends.
    ''' </summary>
    <Fact>
    Public Sub IniFileKeepsCodePage949AndGivesEmptyForMissing()
        ' A fresh GUID name keeps runs from sharing a file, and the Finally block deletes the file
        ' even when an assert fails.
        Dim ini = Path.Combine(Path.GetTempPath(), "lib-" & Guid.NewGuid().ToString("N") & ".ini")
        Try
            IniFile_Write(ini, "진료실", "프린터", "레이저")
            IniFile_Write(ini, "0002", "02", "127.0.0.1")
            ' The second write to 진료실/프린터 replaces 레이저 in place, so 프린터 stays ahead of 용지 in the
            ' expected bytes below.
            IniFile_Write(ini, "진료실", "프린터", "잉크젯")
            IniFile_Write(ini, "진료실", "용지", "A4 용지")

            ' Comparing raw bytes rather than read-back text is what proves the encoding. The
            ' expected layout is one blank line between sections, and every line ends in CRLF,
            ' including the last.
            Assert.Equal(Encoding.GetEncoding(949).GetBytes("[진료실]" & vbCrLf & "프린터=잉크젯" & vbCrLf & "용지=A4 용지" & vbCrLf & vbCrLf &
                                                            "[0002]" & vbCrLf & "02=127.0.0.1" & vbCrLf), File.ReadAllBytes(ini))
            Assert.Equal("잉크젯", IniFile_Read(ini, "진료실", "프린터"))
            Assert.Equal("127.0.0.1", IniFile_Read(ini, "0002", "02"))
            ' A missing key, a missing section and a missing file all read back as an empty
            ' string.
            Assert.Equal("", IniFile_Read(ini, "진료실", "없는키"))
            Assert.Equal("", IniFile_Read(ini, "없는구역", "프린터"))
            Assert.Equal("", IniFile_Read(ini & ".none", "0002", "02"))
        Finally
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub SetupReadFillsWsrecAndSitesFromSetupRowsAndIni()
        OpenProgramConnection()
        ' The site 02 and site 01 rows land in WKSREC by site index. The 00/219 row is inserted
        ' and then deleted, so Setup219 reads as empty after the reload.
        Exec("REPLACE INTO setup (su_kwamok, su_no, su_value) VALUES ('02', '003', 'X3'), ('01', 'Yoyangno', '12345678'), ('00', '219', 'gone')")
        Exec("DELETE FROM setup WHERE su_kwamok = '00' AND su_no = '219'")
        SetSetup("064", "Y")
        ' No setupRead call comes between SetSetup and these asserts, so the in-memory records
        ' already reflect the rows just changed.
        Assert.Equal("Y", WSREC.Setup64)
        Assert.Equal("", WSREC.Setup219)
        Assert.Equal("X3", WKSREC(2).kSetup3)
        Assert.Equal("12345678", WKSREC(1).Yoyangno)
        ' Yoyangno is kept per site: only site 01 has a row, so site 02 stays empty.
        Assert.Equal("", WKSREC(2).Yoyangno)
        ' An upper bound of 5 means WKSREC holds indices 0 through 5.
        Assert.Equal(5, UBound(WKSREC))

        ' [WSREC] of SuClient.ini: "Y" (any case) or "1" is True.
        Dim dir = Path.Combine(Path.GetTempPath(), "lib-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ' Copying the real SuClient.ini keeps its other sections in place, so only the WSREC
            ' keys written below differ from normal.
            File.Copy(Path.Combine(Application.StartupPath, "SuClient.ini"), Path.Combine(dir, "SuClient.ini"))
            IniFile_Write(Path.Combine(dir, "SuClient.ini"), "WSREC", "HanbangYn", "1")
            IniFile_Write(Path.Combine(dir, "SuClient.ini"), "WSREC", "PacsComplete", "y")
            IniFile_Write(Path.Combine(dir, "SuClient.ini"), "WSREC", "ttsYn", "N")
            IniFile_Write(Path.Combine(dir, "SuClient.ini"), "WSREC", "Local", "원무과")
            ' setupRead looks for SuClient.ini under BasePath. The Finally block restores BasePath
            ' and reads again, so later tests see the normal settings.
            BasePath = dir
            setupRead()
            Assert.True(WSREC.HanbangYn)
            Assert.True(WSREC.PacsComplete)
            Assert.True(WSREC.Jaboyn)
            ' "N" is neither Y nor 1, so it reads as False.
            Assert.False(WSREC.ttsYn)
            Assert.Equal("원무과", WSREC.Local)
            ' Setup64 comes from the setup table and survives the ini reload.
            Assert.Equal("Y", WSREC.Setup64)
        Finally
            BasePath = Application.StartupPath
            setupRead()
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub BaseListExistsPdsListAndInnoDbFlag()
        OpenProgramConnection()
        ' Clearing the PDS rows first makes the list contents below deterministic.
        Exec("DELETE FROM baselist WHERE bl_gubun = 'PDS'")
        Exec("INSERT INTO baselist (bl_gubun, bl_code, bl_myung, bl_etc1, bl_etc2, bl_etc3) VALUES " &
             "('PDS', '01', 'DESK1', 'key-1', '10.0.0.11', 'Y'), ('PDS', '02', 'DESK2', 'key-2', '10.0.0.12', '')")
        Assert.True(clsBaseList.Exists("PDS", "02"))
        Assert.False(clsBaseList.Exists("PDS", "03"))

        SetBaseList("InnoDB사용", "InnoDB변환완료", "0")
        BaseListDataRead()
        Dim pds = BaseListR.마약류투약내역조회
        ' Only two PDS rows exist, yet the list has four entries. The unused entries are empty, as
        ' the check on entry 3 shows.
        Assert.Equal(4, pds.Count)
        ' The columns map as bl_code to 사업자, bl_myung to 컴퓨터명, bl_etc1 to 인증키, bl_etc2 to IP주소 and
        ' bl_etc3 to Test.
        Assert.Equal({"01", "DESK1", "key-1", "10.0.0.11", "Y"}, {pds(0).사업자, pds(0).컴퓨터명, pds(0).인증키, pds(0).IP주소, pds(0).Test})
        Assert.Equal("DESK2", pds(1).컴퓨터명)
        Assert.Equal("", pds(3).사업자)
        Assert.False(BaseListData.InnoDB사용.InnoDB변환완료)

        ' Setting the property writes "1" to the baselist row at once, before any reread.
        ' BaseListDataRead then turns that "1" back into True.
        BaseListData.InnoDB사용.InnoDB변환완료 = True
        Assert.Equal("1", Value("SELECT bl_myung FROM baselist WHERE bl_gubun = 'InnoDB사용' AND bl_code = 'InnoDB변환완료'"))
        BaseListDataRead()
        Assert.True(BaseListData.InnoDB사용.InnoDB변환완료)
    End Sub

    <Fact>
    Public Sub IsDemonComNamesThisComputerOnly()
        OpenProgramConnection()
        ' The name is stored in lower case to show that the match ignores case.
        SetBaseList("AlterTables", "테이블변경", COMNAME.ToLower())
        Dim kept As New DemonComService("AlterTables", "테이블변경", 1200)
        Assert.True(kept.IsDemonCom)

        SetBaseList("AlterTables", "테이블변경", "OTHER-PC")
        Assert.False(New DemonComService("AlterTables", "테이블변경").IsDemonCom)
        ' The existing instance keeps its True after the row changes. Only a newly built service
        ' sees OTHER-PC.
        Assert.True(kept.IsDemonCom)
        ' A code with no baselist row gives False.
        Assert.False(New DemonComService("AlterTables", "없는그룹").IsDemonCom)
    End Sub

    <Fact>
    Public Sub TableCreateMakesDatedTableAndAddsMissingColumn()
        OpenProgramConnection()
        ' Dropping the table first forces TableCreate to build ch202512 from scratch.
        Exec("DROP TABLE IF EXISTS cs2002.ch202512")
        TableCreate(myCon, "", "cs2002", "ch202512")
        Dim position = ColumnPosition("ch202512", "ch_jinchal")
        Assert.NotNull(position)

        ' After one column is dropped, the list overload must add it back to the existing table at
        ' the same ordinal position, not at the end.
        Exec("ALTER TABLE cs2002.ch202512 DROP COLUMN ch_jinchal")
        Assert.Null(ColumnPosition("ch202512", "ch_jinchal"))
        TableCreate(myCon, New List(Of CreateTableRecord) From {New CreateTableRecord("cs2002", "ch202512", "support")})
        Assert.Equal(position, ColumnPosition("ch202512", "ch_jinchal"))
    End Sub

    <Fact>
    Public Sub MySelectRunsInTheNamedDatabaseAndReturns()
        OpenProgramConnection()
        ' The third argument runs the query in that database. An empty or omitted name leaves it
        ' on cs2002.
        Assert.Equal("jinryo01", My_SELECT(myCon, "SELECT DATABASE()", "jinryo01").Rows(0)(0))
        Assert.Equal("cs2002", My_SELECT(myCon, "SELECT DATABASE()", "").Rows(0)(0))
        ' A query on a missing table yields an empty DataTable instead of throwing.
        Assert.Equal(0, My_SELECT(myCon, "SELECT * FROM no_such_table", "han01").Rows.Count)
        ' After the earlier calls the connection is back on cs2002, so a named database does not
        ' carry over to later queries.
        Assert.Equal("cs2002", My_SELECT(myCon, "SELECT DATABASE()").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DpQueryMapsColumnsAfterTheirPrefix()
        OpenProgramConnection()
        Exec("DELETE FROM proupdateclient WHERE puc_computername = 'LIB-PC'")
        Exec("INSERT INTO proupdateclient (puc_computername, puc_version, puc_date) VALUES ('LIB-PC', 'V25120100', '2025-12-01 10:20:30')")
        ' puc_date fills the property Date, which is the column name after its puc_ prefix. A
        ' chart with no row gives Nothing.
        Assert.Equal(#2025-12-01 10:20:30#, Models.ProUpdateClientRepository.GetProUpdateClient("LIB-PC").Date)
        Assert.Null(Models.ProUpdateClientRepository.GetProUpdateClient("NO-SUCH-PC"))

        Exec("REPLACE INTO doctor (doctor_code, doctor_ymd, doctor_saup) VALUES ('LIB1', '20250101', '03')")
        ' In the same way, doctor_saup fills Saup.
        Dim doctors = DpQuery(Of Doctor)(myCon, "SELECT doctor_saup FROM doctor GROUP BY doctor_saup ORDER BY doctor_saup", WSREC.DBDir, "cs2002")
        Assert.Contains(doctors, Function(d) d.Saup = "03")
    End Sub

    <Fact>
    Public Sub HLenCountsKoreanAsTwoBytes()
        ' Each Hangul syllable counts as 2 and each ASCII character as 1, so 3×2 + 3 = 9.
        Assert.Equal(9, HLen("홍길동abc"))
        Assert.Equal(0, HLen(""))
    End Sub

    <Fact>
    Public Sub TableExistCreatesMissingTableThroughConnectionPlugin()
        OpenProgramConnection()
        Exec("DROP TABLE IF EXISTS cs2002.smsautosend")
        ' Without the create flag a missing table only yields False. With True the table is
        ' created and True is returned, and the column check confirms the real schema exists.
        Assert.False(modMe.TableExist(myCon, "", WSREC.DBDir, "smsautosend"))
        Assert.True(modMe.TableExist(myCon, "", WSREC.DBDir, "smsautosend", True))
        Assert.NotNull(ColumnPosition("smsautosend", "sas_auto"))
        Assert.True(modMe.TableExist(myCon, "", WSREC.DBDir, "smsautosend"))
    End Sub

    <Fact>
    Public Sub SaupSetupReadReloadsSites()
        OpenProgramConnection()
        ' The REPLACE then overwrites the N with Y, so reading Y shows that saupsetupRead reads
        ' the table at call time.
        SetSetup("011", "N", "01")
        Exec("REPLACE INTO setup (su_kwamok, su_no, su_value) VALUES ('01', '011', 'Y'), ('01', 'Yoyangno', '87654321')")
        ' The class is reached by reflection in pelnodexSetupRead.dll, and the array it returns
        ' replaces WKSREC.
        WKSREC = DllReflection("pelnodexSetupRead.dll", "clsSetupread").saupsetupRead(myCon, BasePath, False, "")
        Assert.Equal("Y", WKSREC(1).kSetup11)
        Assert.Equal("87654321", WKSREC(1).Yoyangno)
    End Sub
End Class
