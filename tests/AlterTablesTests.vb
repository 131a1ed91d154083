Imports System.Reflection

''' <summary>
''' The table maintenance run once across the clinic's computers: AlterTablesService's claims in tablechecklog
''' and the repository's operations as the service starts them, against the tests' own databases.
''' </summary>
Public Class AlterTablesTests
    ''' <summary>
    ''' The previous month as yyyyMM, for example "202502" when run in March 2025. Each test builds
    ''' its month tables from this suffix (kb202502, ch202502 and so on). Being Shared, it is fixed
    ''' once per test run.
    ''' </summary>
    Private Shared ReadOnly LastMonth As String = Format(Now.AddMonths(-1), "yyyyMM")

    ''' <summary>db.name made like the shipped definition of its kind (the prefix table in cs2002), without column.</summary>
    Private Shared Sub MonthTable(db As String, kind As String, name As String, Optional column As String = "")
        ' Dropping any earlier copy first means LIKE always rebuilds the table from cs2002's
        ' definition as it stands now.
        Exec($"DROP TABLE IF EXISTS {db}.{name}")
        Exec($"CREATE TABLE {db}.{name} LIKE cs2002.{kind}")
        ' With no column given, the copy matches its definition. Dropping a column leaves the
        ' table one column behind, so the maintenance under test has something to add back.
        If column <> "" Then Exec($"ALTER TABLE {db}.{name} DROP COLUMN {column}")
    End Sub

    ''' <summary>
    ''' A schema, table and column name match at most one row of information_schema.columns, so the
    ''' count read back as text is "1" or "0".
    ''' </summary>
    Private Shared Function HasColumn(db As String, table As String, column As String) As Boolean
        Return Value("SELECT COUNT(*) FROM information_schema.columns WHERE table_schema = @p0 AND table_name = @p1 AND column_name = @p2", db, table, column) = "1"
    End Function

    ''' <summary>
    ''' Returns the computer holding the claim, or Nothing when no row has the key; the asserts use
    ''' Null for "unclaimed".
    ''' </summary>
    Private Shared Function Claim(key As String) As String
        Return Value("SELECT kcl_computer FROM tablechecklog WHERE kcl_version = @p0", key)
    End Function

    ''' <summary>
    ''' CREATE_TIME changes when a table is rebuilt, so the tests compare it before and after to
    ''' tell a rebuild from an ANALYZE.
    ''' </summary>
    Private Shared Function CreateTime(db As String, table As String) As String
        Return Value("SELECT CREATE_TIME FROM information_schema.tables WHERE table_schema = @p0 AND table_name = @p1", db, table)
    End Function

    <Fact>
    Public Sub StartClaimsTheMonthlyJobOnceAndClearsStaleClaims()
        OpenProgramConnection()
        ' The claim key for the current four-hour window. At 10:15 on 2025-03-07, (10 - 1) \ 4 + 1
        ' = 3 and 3 * 4 = 12, giving "altertbls_25030712". VB's \ truncates toward zero, so hour 0
        ' gives (-1) \ 4 = 0 and the suffix 4, the same as hours 1 to 4.
        Dim key = $"altertbls_{Now:yyMMdd}{((Now.Hour - 1) \ 4 + 1) * 4}"
        ' Clears every claim so that a row left by an earlier run cannot block this one.
        Exec("DELETE FROM tablechecklog")
        ' The job's visible effect: it should add kb_ymd back to last month's kb table.
        MonthTable("jinryo01", "kb", "kb" & LastMonth, "kb_ymd")

        ' Only the AlterTables computer runs it.
        SetBaseList("AlterTables", "테이블변경", "OTHER-PC")
        ' With the task assigned to another computer, Start must leave the key unclaimed.
        Call New AlterTablesService().Start()
        Assert.Null(Claim(key))

        ' A claim of the key by another computer blocks.
        SetBaseList("AlterTables", "테이블변경", COMNAME)
        ' This one instance is reused by the later Start calls and by the reflected isActing.
        Dim service As New AlterTablesService
        Exec("INSERT INTO tablechecklog (kcl_version, kcl_computer, kcl_etc1) VALUES (@p0, 'OTHER-PC', '1')", key)
        service.Start()
        Assert.Equal("OTHER-PC", Claim(key))

        ' Unclaimed: stale claims of the task's prefix go, this computer claims the key and the job runs.
        Exec("DELETE FROM tablechecklog")
        ' The stale-claim rule has two sides. A claim 15 days old goes and one 13 days old stays,
        ' so the age limit lies between them. It also applies only to the task's own altertbls_
        ' prefix, which is why opttables_old survives.
        Exec("INSERT INTO tablechecklog (kcl_version, kcl_computer, kcl_etc1, kcl_date) VALUES ('altertbls_old', 'X', '1', NOW() - INTERVAL 15 DAY), " &
             "('altertbls_recent', 'X', '1', NOW() - INTERVAL 13 DAY), ('opttables_old', 'X', '1', NOW() - INTERVAL 15 DAY)")
        service.Start()
        Assert.Equal(Environment.MachineName, Claim(key))
        Assert.Null(Claim("altertbls_old"))
        Assert.Equal("X", Claim("altertbls_recent"))
        Assert.Equal("X", Claim("opttables_old"))
        ' The job runs after Start returns, so the test polls up to 120 × 250 ms = 30 s for the
        ' column to reappear.
        For i = 1 To 120
            If HasColumn("jinryo01", "kb" & LastMonth, "kb_ymd") Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Assert.True(HasColumn("jinryo01", "kb" & LastMonth, "kb_ymd"))

        ' Optimize and InnoDB conversion: another computer's claim blocks, this computer's own only under the same window handle.
        Dim isActing = Function(handle As String) CBool(GetType(AlterTablesService).GetMethod("isActing", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(service, {"opttables_x", handle}))
        ' With no row for the key, nothing is acting.
        Assert.False(isActing("111"))
        Exec("INSERT INTO tablechecklog (kcl_version, kcl_computer, kcl_etc1, kcl_etc2) VALUES ('opttables_x', 'OTHER-PC', '1', '111')")
        Assert.True(isActing("111"))
        ' Once the claim is this computer's, the window handle decides: the same handle "111"
        ' counts as acting, while "222" does not.
        Exec("UPDATE tablechecklog SET kcl_computer = @p0 WHERE kcl_version = 'opttables_x'", Environment.MachineName)
        Assert.True(isActing("111"))
        Assert.False(isActing("222"))
    End Sub

    <Fact>
    Public Sub AlterAllTablesBringsEveryMonthTableToItsDefinition()
        OpenProgramConnection()
        ' One column is removed from a month table of each of six kinds, spread over cs2002,
        ' jinryo01 and han01. A single AlterAllTables call must restore all six.
        MonthTable("cs2002", "ch", "ch" & LastMonth, "ch_savechk")
        MonthTable("cs2002", "hch", "hch" & LastMonth, "ch_opuser")
        MonthTable("cs2002", "la", "la" & LastMonth, "la_ymd")
        MonthTable("jinryo01", "jr", "jr" & LastMonth, "jr_time")
        MonthTable("han01", "jy", "jy" & LastMonth, "jy_gschk")
        MonthTable("jinryo01", "jn", "jn" & LastMonth, "jn_ymd")

        Using repo As New AlterTablesRepository
            repo.AlterAllTables()
        End Using

        Assert.True(HasColumn("cs2002", "ch" & LastMonth, "ch_savechk"))
        Assert.True(HasColumn("cs2002", "hch" & LastMonth, "ch_opuser"))
        Assert.True(HasColumn("cs2002", "la" & LastMonth, "la_ymd"))
        Assert.True(HasColumn("jinryo01", "jr" & LastMonth, "jr_time"))
        Assert.True(HasColumn("han01", "jy" & LastMonth, "jy_gschk"))
        Assert.True(HasColumn("jinryo01", "jn" & LastMonth, "jn_ymd"))
    End Sub

    <Fact>
    Public Sub AlterTablesDayAddsTheDurlistIndexesOnce()
        OpenProgramConnection()
        ' IF EXISTS lets the test start whether or not an earlier run left the indexes in place.
        Exec("ALTER TABLE durlist DROP INDEX IF EXISTS emrdlindex_00, DROP INDEX IF EXISTS dlindex_00")
        ' Each entry is name:column, ordered by index name and then position in the index.
        ' Comparing the whole string therefore checks both the names and the column order.
        Dim indexes = Function() Value("SELECT GROUP_CONCAT(CONCAT(INDEX_NAME, ':', COLUMN_NAME) ORDER BY INDEX_NAME, SEQ_IN_INDEX) FROM information_schema.statistics " &
                                       "WHERE table_schema = 'cs2002' AND table_name = 'durlist'")
        Dim log = IO.Path.Combine(Application.StartupPath, "ErrLog.log")
        ' The log's length before the run, so that only text appended by this test is searched
        ' afterwards.
        Dim logAt = If(IO.File.Exists(log), IO.File.ReadAllText(log).Length, 0)
        Const Both = "dlindex_00:dl_etc7,dlindex_00:dl_ymd,emrdlindex_00:dl_send,emrdlindex_00:dl_computer,emrdlindex_00:dl_ymd,emrdlindex_00:dl_etc6"

        Using repo As New AlterTablesRepository
            repo.alterTablesDay()
            Assert.Equal(Both, indexes())
            ' The second call with both indexes present must neither fail nor duplicate them.
            ' After one index is dropped, the third call must recreate just that one.
            repo.alterTablesDay()
            Exec("ALTER TABLE durlist DROP INDEX emrdlindex_00")
            repo.alterTablesDay()
        End Using
        Assert.Equal(Both, indexes())
        ' Waits before reading the log so that a write still under way is included.
        Threading.Thread.Sleep(500)
        ' No error naming durlist may have been appended during the three calls.
        Assert.DoesNotContain("durlist", If(IO.File.Exists(log), IO.File.ReadAllText(log).Substring(logAt), ""))
    End Sub

    <Fact>
    Public Sub OptimizeTablesRebuildsTheWeekdaysTables()
        OpenProgramConnection()
        ' Six months back lies outside Monday's range of the last 3 to next 1 month, so this table
        ' must stay untouched.
        Dim old = "ch" & Format(Now.AddMonths(-6), "yyyyMM")
        MonthTable("cs2002", "ch", "ch" & LastMonth)
        MonthTable("cs2002", "ch", old)
        MonthTable("jinryo01", "jr", "jr" & LastMonth)
        Dim day = "d" & Format(Now.AddDays(-1), "yyyyMMdd")
        ' Created without a schema, so it lands in the connection's default database, which times
        ' reads as cs2002.
        Exec($"DROP TABLE IF EXISTS {day}")
        Exec($"CREATE TABLE {day} (a INT)")
        Exec("DELETE FROM doctor")
        Exec("INSERT INTO doctor (doctor_code, doctor_ymd, doctor_saup) VALUES ('D1', '20000101', '01')")
        SetSetup("011", "N", "01")
        ' Order: last month's ch, the old ch, last month's jr, yesterday's d table and wj. The
        ' expected arrays below follow this order.
        Dim times = Function() {CreateTime("cs2002", "ch" & LastMonth), CreateTime("cs2002", old), CreateTime("jinryo01", "jr" & LastMonth),
                                CreateTime("cs2002", day), CreateTime("cs2002", "wj")}
        Dim before = times()
        ' CREATE_TIME has one-second resolution, so waiting over a second makes any rebuild show
        ' up as a changed time.
        Threading.Thread.Sleep(1100)

        Using repo As New AlterTablesRepository
            ' InnoDB in use: ANALYZE only, nothing is rebuilt.
            BaseListData.InnoDB사용.InnoDB사용여부 = True
            repo.optimizeTables(DayOfWeek.Monday)
            ' With InnoDB in use, all five times must equal the originals.
            Assert.Equal(before, times())

            ' Monday: the support tables of the last 3 to next 1 month; Saturday: the sites' visit tables; Sunday: the
            ' history tables; Tuesday: the fixed cs2002 list.
            BaseListData.InnoDB사용.InnoDB사용여부 = False
            repo.optimizeTables(DayOfWeek.Monday)
            Dim now = times()
            ' Monday rebuilds only last month's ch; the other four keep their times.
            Assert.Equal({False, True, True, True, True}, Enumerable.Range(0, 5).Select(Function(i) now(i) = before(i)).ToArray())
            repo.optimizeTables(DayOfWeek.Saturday)
            repo.optimizeTables(DayOfWeek.Sunday)
            repo.optimizeTables(DayOfWeek.Tuesday)
            now = times()
            ' After the other three days, only the six-month-old ch has kept its original time;
            ' every other table was rebuilt on some day.
            Assert.Equal({False, True, False, False, False}, Enumerable.Range(0, 5).Select(Function(i) now(i) = before(i)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub InnoDBConversionConvertsAriaTablesAndStoresTheFlag()
        OpenProgramConnection()
        ' Outside 01:00-06:00, the test reruns itself under faketime. The child runs only this
        ' method and must report exactly one passing test.
        If modClickDemon.isTimeOver("0100", "0600") Then
            ' The conversion works only 01:00-06:00: this test runs again in a process whose clock reads 02:00 today.
            Dim psi As New ProcessStartInfo("faketime", $"""{Now:yyyy-MM-dd} 02:00:00"" mono xunit.console.exe galvaVo.Tests.dll -noappdomain " &
                                            $"-method {GetType(AlterTablesTests).FullName}.{NameOf(InnoDBConversionConvertsAriaTablesAndStoresTheFlag)}") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Application.StartupPath}
            Using p = Process.Start(psi)
                Dim output = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Assert.True(p.ExitCode = 0 AndAlso output.Contains("Total: 1, Errors: 0, Failed: 0, Skipped: 0"), output)
            End Using
            ' The parent stops here; the conversion asserts ran in the child.
            Return
        End If

        ' Two Aria tables; InnoDB cannot take the second one's 1100 columns: that error is logged and the run goes on.
        Exec("DROP TABLE IF EXISTS ariatest, ariabig")
        Exec("CREATE TABLE ariatest (a INT) ENGINE = Aria")
        ' A table of 1100 INT columns, c1 to c1100, built from Range.
        Exec("CREATE TABLE ariabig (" & String.Join(", ", Enumerable.Range(1, 1100).Select(Function(i) $"c{i} INT")) & ") ENGINE = Aria")
        ' Resetting the flag to "0" makes the conversion run again.
        SetBaseList("InnoDB사용", "InnoDB변환완료", "0")
        Exec("DELETE FROM doctor")
        Exec("INSERT INTO doctor (doctor_code, doctor_ymd, doctor_saup) VALUES ('D1', '20000101', '01')")
        Dim log = IO.Path.Combine(Application.StartupPath, "ErrLog.log")
        Dim logAt = If(IO.File.Exists(log), IO.File.ReadAllText(log).Length, 0)

        Using repo As New AlterTablesRepository
            repo.InnoDBConversionTables()
        End Using
        Dim engine = Function(t As String) Value("SELECT CONCAT(ENGINE, ' ', ROW_FORMAT) FROM information_schema.tables WHERE table_schema = 'cs2002' AND table_name = @p0", t)
        Assert.Equal("InnoDB Compressed", engine("ariatest"))
        ' ariabig's conversion fails, so it keeps its Aria engine while ariatest is converted.
        Assert.StartsWith("Aria", engine("ariabig"))
        Threading.Thread.Sleep(500)
        Assert.Contains("ALTER TABLE ariabig ENGINE = InnoDB", IO.File.ReadAllText(log).Substring(logAt))
        ' The flag is stored in baselist and in memory even though one table failed to convert.
        Assert.Equal("1", Value("SELECT bl_myung FROM baselist WHERE bl_gubun = 'InnoDB사용' AND bl_code = 'InnoDB변환완료'"))
        Assert.True(BaseListData.InnoDB사용.InnoDB변환완료)
        Exec("DROP TABLE ariatest, ariabig")
    End Sub
End Class
