' Runs scheduled maintenance on the server's databases through one connection owned by a CsMaria
' instance. The same connection is shared with the two repositories, which find the tables to work
' on. The code does four jobs: it queues matching tables by kind and hands each batch to
' TableCreate; it runs a weekday-based OPTIMIZE or ANALYZE; it splits oversized log tables into
' dated backups; and it converts Aria tables to compressed InnoDB only while isTimeOver("0100",
' "0600") stays false. It also adds durlist indexes when they are missing, and Dispose releases
' the connection and the repositories.
Imports galvaVo.InformationSchema.Models
Imports pelnodexModCommon
Imports pelnodexModCommon.BaseListData
Imports pelnodexModels.Cs2002
Imports pelnodexVarSetup.clsVarSetup

Public Class AlterTablesRepository
    Implements IDisposable

    ''' <summary>
    ''' Owns the connection used by every query in this class; Dispose releases it, and after that
    ''' Conn can no longer be used.
    ''' </summary>
    Private _db As New CsMaria("mysql")
    Private ReadOnly Property Conn As MySql.Data.MySqlClient.MySqlConnection
        Get
            Return _db.Conn
        End Get
    End Property

    ''' <summary>
    ''' Scratch list that Run fills for one kind and passes to TableCreate; the getter creates it
    ''' lazily, so it is never Nothing when read through CtList.
    ''' </summary>
    Private _ctList As List(Of CreateTableRecord)
    Private ReadOnly Property CtList As List(Of CreateTableRecord)
        Get
            If _ctList Is Nothing Then
                _ctList = New List(Of CreateTableRecord)
            End If
            Return _ctList
        End Get
    End Property

    ''' <summary>
    ''' Instance field initializers run in declaration order, so _db already exists when Conn is
    ''' read here; moving these two fields above _db would make Conn throw.
    ''' </summary>
    Private _tablesRepository As New TablesRepository(Conn)
    Private _databasesRepository As New DataBasesRepository(Conn)

    ''' <summary>
    ''' Each Run call starts from a cleared list, so the kinds are processed as ten separate
    ''' TableCreate batches in this fixed order.
    ''' </summary>
    Public Sub AlterAllTables()
        Run("ch")
        Run("la")
        Run("jr")
        Run("jy")
        Run("js")
        Run("jn")
        Run("jc")
        Run("ji")
        Run("sy")
        Run("kb")
    End Sub

    ''' <summary>
    ''' Visits tables in descending name order, so for two names like ch202401 and ch202312 the
    ''' first one is handled first.
    ''' </summary>
    Private Sub AlterBase(func As Func(Of List(Of TablesModel)), action As Action(Of TablesModel))
        Dim atbls = func.Invoke()
        For Each tbls In atbls.OrderByDescending(Function(x) x.TABLE_NAME)
            action.Invoke(tbls)
        Next
    End Sub

    Private Sub AlterCh()
        AlterBase(Function() _tablesRepository.GetChTablesOfJiwon(),
                  Sub(tbls)
                      ' A table name starting with "h" gets the "hsupport" type, so hch202401
                      ' becomes hsupport and ch202401 becomes support.
                      Dim ttype = If(Microsoft.VisualBasic.Left(tbls.TABLE_NAME, 1) = "h", "hsupport", "support")
                      ' Only names ending in six digits are queued; a name like "ch" with no
                      ' numeric suffix is skipped.
                      If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 6)) Then
                          CtList.Add(New CreateTableRecord(tbls.TABLE_SCHEMA, tbls.TABLE_NAME, ttype))
                      End If
                  End Sub)
    End Sub

    Private Sub AlterLa()
        AlterBase(Function() _tablesRepository.GetLaTablesOfJiwon(),
                  Sub(tbls)
                      CtList.Add(New CreateTableRecord(tbls.TABLE_SCHEMA, tbls.TABLE_NAME, "support"))
                  End Sub)
    End Sub

    Private Sub AlterJinryo(kind As String)
        AlterBase(Function() _tablesRepository.GetJinryoTables(kind),
                  Sub(tbls)
                      ' The schema prefix is compared in lower case, so a schema starting "HAN" or
                      ' "han" gets "hjinryo" and every other schema gets "jinryo".
                      Dim ttype = If(Microsoft.VisualBasic.Left(tbls.TABLE_SCHEMA, 3)?.ToLower() = "han", "hjinryo", "jinryo")
                      CtList.Add(New CreateTableRecord(tbls.TABLE_SCHEMA, tbls.TABLE_NAME, ttype))
                  End Sub)
    End Sub

    Private Sub Run(kind As String)
        ' Clearing first keeps tables from an earlier kind out of this batch; an unknown kind
        ' matches no Case, so TableCreate is still called, with an empty list.
        CtList.Clear()
        Select Case kind
            Case "ch"
                AlterCh()
            Case "la"
                AlterLa()
            Case "jr", "jy", "js", "jn", "jc", "kb", "ji", "sy"
                AlterJinryo(kind)
        End Select
        TableCreate(Conn, CtList)
    End Sub

    ''' <summary>
    ''' All names go into one ANALYZE TABLE statement joined by commas; failures are logged with the
    ''' stack trace and the query text and are not rethrown.
    ''' </summary>
    Private Sub analyzeExcecute(Tables() As String)
        Dim sQuery As String = " ANALYZE TABLE "
        sQuery = sQuery & Join(Tables, ", ")

        Try
            My_EXECUTE_TIMEOUT(Conn, sQuery, WSREC.DBDir, 10800)

        Catch ex As Exception
            Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
            Ref.PelnodexLogs.LoggingErrorAsync(sEx)
        End Try
    End Sub

    Private Sub optimizeExcecute(Tables() As String)
        ' When InnoDB사용.InnoDB사용여부 is set, ANALYZE is run instead of OPTIMIZE and the OPTIMIZE
        ' path is skipped entirely.
        If InnoDB사용.InnoDB사용여부 Then
            analyzeExcecute(Tables)
            Exit Sub
        End If

        Dim sQuery As String = " OPTIMIZE TABLE "
        sQuery = sQuery & Join(Tables, ", ")

        Try
            My_EXECUTE_TIMEOUT(Conn, sQuery, WSREC.DBDir, 10800)

        Catch ex As Exception
            Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
            Ref.PelnodexLogs.LoggingErrorAsync(sEx)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the maintenance routine for the given weekday; callers pass the day, so the routine
    ''' can be run for a day other than today.
    ''' </summary>
    Public Sub optimizeTables(weekDay As DayOfWeek)
        Select Case weekDay
            Case DayOfWeek.Sunday
                optimizeTablesSunday()
            Case DayOfWeek.Monday
                optimizeTablesMonday()
            Case DayOfWeek.Tuesday
                optimizeTablesTuesday()
            Case DayOfWeek.Wednesday
                optimizeTablesWednesday()
            Case DayOfWeek.Thursday
                optimizeTablesThursday()
            Case DayOfWeek.Friday
                optimizeTablesFriday()
            Case DayOfWeek.Saturday
                optimizeTablesSaturday()
        End Select
    End Sub

    Private Sub optimizeTablesSunday()
        ' Split keeps the quotes and surrounding spaces, so each element is a quoted SQL literal
        ' such as " 'd'" rather than a bare name.
        Dim sTableNames() As String = " 'd', 'hd' ".Split(",")
        _tablesRepository.GetHistoryTables(sTableNames, "").ForEach(
            Sub(tbls As TablesModel)
                ' Only tables whose last eight characters are numeric are optimized, and each is
                ' optimized in its own statement, so one failure does not stop the rest.
                If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 8)) Then
                    optimizeExcecute({tbls.TABLE_SCHEMA & "." & tbls.TABLE_NAME})
                End If
            End Sub)
    End Sub

    Private Sub optimizeTablesMonday()
        ' The window runs from three months back to one month ahead, with both ends as six-digit
        ' yyyyMM strings.
        Dim sTS As String = Format(Now.AddMonths(-3), "yyyyMM")
        Dim sTE As String = Format(Now.AddMonths(1), "yyyyMM")

        Dim sTableNames() As String = " 'ch', 'la', 'hch' ".Split(",")
        _tablesRepository.GetJiwonTables(sTableNames, sTS, sTE, "").ForEach(
            Sub(tbls As TablesModel)
                ' Six-digit numeric suffix check, matching the month-suffixed table names used
                ' elsewhere in this class.
                If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 6)) Then
                    optimizeExcecute({tbls.TABLE_SCHEMA & "." & tbls.TABLE_NAME})
                End If
            End Sub)
    End Sub

    Private Sub optimizeTablesTuesday()
        Dim sDBNames() As String = " 'cs2002' ".Split(",")
        Dim sTableNames() As String = " 'wj', 'bh', 'it', 'ich', 'bsh', 'gd01', 'gd02', 'gd03', 'gd04', 'gd05', 'gd09', 'gd20', 'gd22', 'gd23', 'hgd01', 'hgd02', 'hgd03', 'hgd04',
      'addorder', 'ak', 'baselist', 'breport', 'consult', 'durlist', 'barlist', 'blwait', 'eqwait', 'firstchart', 'hsjc', 'input', 'jd', 'kc', 'me', 'nmessage2', 
      'nmessage4', 'nmsgdis', 'odr', 'optometry', 'ptlist', 'ptprogress', 'ptschedule', 'sd', 'sjc'".Split(",")
        ' Every table returned from the fixed cs2002 list is optimized separately; there is no
        ' suffix filter here.
        _tablesRepository.GetTables(sDBNames, sTableNames, "").ForEach(
            Sub(tbls As TablesModel)
                optimizeExcecute({tbls.TABLE_SCHEMA & "." & tbls.TABLE_NAME})
            End Sub)
    End Sub

    Private Sub optimizeTablesWednesday()
        Dim lSize As Long = 536870912

        ' Each of the three log tables is checked on its own, and only those whose reported length
        ' exceeds lSize are split off.
        Dim nLength = _tablesRepository.getTableLength("cs2002", "nslogs")
        If nLength > lSize Then
            ' nslogs moves out of cs2002 into cs2002log, while mdlog and vslog stay within
            ' cs2002log.
            logTableSeparate("cs2002", "nslogs", "cs2002log")
        End If

        nLength = _tablesRepository.getTableLength("cs2002log", "mdlog")
        If nLength > lSize Then
            logTableSeparate("cs2002log", "mdlog", "cs2002log")
        End If

        nLength = _tablesRepository.getTableLength("cs2002log", "vslog")
        If nLength > lSize Then
            logTableSeparate("cs2002log", "vslog", "cs2002log")
        End If
    End Sub

    ''' <summary>
    ''' Moves a table aside as stn_bak_yyyyMMdd in ddb and recreates an empty table with the
    ''' original name in sdb, so nslogs on a given day becomes cs2002log.nslogs_bak_ followed by
    ''' that day's date.
    ''' </summary>
    Private Sub logTableSeparate(sdb As String, stn As String, ddb As String)
        Dim sTableName = stn & "_bak_" & Format(Now, "yyyyMMdd")
        ' The CREATE TABLE text must be read before the rename, while the table still exists under
        ' its original name.
        Dim sSQL = _tablesRepository.getCreatTableSql(sdb, stn)
        '------------------------------------------------------------------
        Dim sQuery = String.Format(" ALTER TABLE {0} RENAME {1} ", sdb & "." & stn, ddb & "." & sTableName)
        ' Each step has its own Try, so a failed rename is logged and the recreate is still
        ' attempted.
        Try
            My_EXECUTE_TIMEOUT(Conn, sQuery, ddb, 10800)

        Catch ex As Exception
            Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
            Ref.PelnodexLogs.LoggingErrorAsync(sEx)
        End Try
        '------------------------------------------------------------------
        Try
            My_EXECUTE_TIMEOUT(Conn, sSQL, sdb, 10800)

        Catch ex As Exception
            Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sSQL)
            Ref.PelnodexLogs.LoggingErrorAsync(sEx)
        End Try
    End Sub

    Private Sub optimizeTablesFriday()

    End Sub

    Private Sub optimizeTablesThursday()

    End Sub

    Private Sub optimizeTablesSaturday()
        ' Grouping yields one row per distinct doctor_saup value, so each per-saup database is
        ' handled once.
        Dim sRes As String = " SELECT doctor_saup FROM doctor GROUP BY doctor_saup ORDER BY doctor_saup"
        Dim dt = DpQuery(Of Doctor)(Conn, sRes, WSREC.DBDir, "cs2002")

        Dim DataBaseList As New List(Of String)

        Dim sTS As String = Format(Now.AddMonths(-3), "yyyyMM")
        Dim sTE As String = Format(Now.AddMonths(1), "yyyyMM")

        For Each dr In dt
            ' An entry whose kSetup11 is "Y" (in any case) uses the MisDir prefix, and any other
            ' value uses JinryoDir; the saup value is appended to form the database name.
            Dim sDir = If(UCase(WKSREC(dr.Saup).kSetup11) = "Y", WSREC.MisDir, WSREC.JinryoDir) & dr.Saup
            ' The name is wrapped in single quotes here because the list is passed on as SQL
            ' literals, like the table-name arrays.
            DataBaseList.Add("'" & sDir & "'")
        Next
        Dim sTableNames() As String = " 'jr', 'jy', 'js', 'jn', 'jc', 'kb', 'ji', 'sy', 'cjr', 'cjy', 'cjs', 'cjn', 'cjc', 'ckb' ".Split(",")

        _tablesRepository.GetJinryoTablesFromTerm(DataBaseList.ToArray, sTableNames, sTS, sTE).ForEach(
            Sub(tbls As TablesModel)
                optimizeExcecute({tbls.TABLE_SCHEMA & "." & tbls.TABLE_NAME})
            End Sub)
    End Sub

    ''' <summary>
    ''' Both statements use the bare table name, so they act on dbName, which is passed as the
    ''' database to run in; the timeout is 18000 here, compared with 10800 elsewhere.
    ''' </summary>
    Private Sub InnoDbConvert(dbName As String, tbName As String)
        Dim sQuery As String = String.Format(" ALTER TABLE {0} ENGINE = InnoDB, ROW_FORMAT = COMPRESSED;
      ANALYZE TABLE {1}; ", tbName, tbName)
        Try
            My_EXECUTE_TIMEOUT(Conn, sQuery, dbName, 18000)

        Catch ex As Exception
            Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
            Ref.PelnodexLogs.LoggingErrorAsync(sEx)
        End Try

    End Sub

    ''' <summary>
    ''' The groups run in this order, and each checks isTimeOver before it starts; because every
    ''' listing is filtered to ENGINE = 'Aria' and conversion changes the engine, a later call picks
    ''' up only the tables still left.
    ''' </summary>
    Public Sub InnoDBConversionTables()
        cs2002Convert()
        jiwonConvert()
        historyConvert()
        jinryoConvert()
        sunapConvert()
        allDataBaseConvert()
    End Sub

    Private Sub cs2002Convert()
        If isTimeOver("0100", "0600") Then Exit Sub

        Dim sDBNames() As String = " 'cs2002' ".Split(",")
        Dim sTableNames() As String = " 'wj', 'wjlog', 'bh', 'bhlog', 'it', 'itlog', 'ich', 'ichlog', 'bsh', 'bshlog', 'gd01', 'gd02', 'gd03', 'gd04', 'gd05', 
      'gd09', 'gd20', 'gd22', 'gd23', 'hgd01', 'hgd02', 'hgd03', 'hgd04', 
      'addorder', 'ak', 'baselist', 'breport', 'consult', 'durlist', 'barlist', 'blwait', 'eqwait', 'firstchart', 'hsjc', 'input', 'jd', 'kc', 'me', 
      'nmessage2', 'nmessage4', 'nmsgdis', 'odr', 'optometry', 'ptlist', 'ptprogress', 'ptschedule', 'sd', 'sjc', 
      'auth_log', 'authnew', 'basejumsu', 'besikcode', 'besiklist', 'bh_latest', 'bloodbase', 'bloodin', 'bloodout', 'br', 'brsmslist', 'bs', 'bsbase', 
      'cc', 'cerlist',  'certificateattr', 'certificateattrsitem', 'CertificateForm', 'certificateformattr', 'certificatelist', 'certificatelistattr', 
      'certificateso', 'ceruserauth', 'doctor', 'dp', 'fd', 'firstchartlog', 'hbr', 'instrorder', 'instrorderlist', 'jsd', 'jsdlog', 'kt', 'ltcdrglist', 
      'ltcdrglistlog', 'stayoverlist', 'trustlist', 'trustmemo', 'trustdisease', 'trusttreatment', 'ye', 
      'cash', 'cashlog', 'card', 'cardlog', 'misu', 'snbatch', 'stbatch', 'slbatch', 'stbatch', 'snbatchlist', 'snbatchmoney'
      ".Split(",")
        _tablesRepository.GetTables(sDBNames, sTableNames, " AND ENGINE = 'Aria' ").ForEach(
            Sub(tbls As TablesModel)
                ' Exit Sub inside a ForEach lambda leaves only the lambda, so the remaining tables
                ' are still visited but each returns at once without converting.
                If isTimeOver("0100", "0600") Then Exit Sub
                InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
            End Sub)
    End Sub

    Private Sub historyConvert()
        If isTimeOver("0100", "0600") Then Exit Sub

        ' Uses the same quoted history-table list as the Sunday optimize, here limited to Aria
        ' tables.
        Dim sTableNames() As String = " 'd', 'hd' ".Split(",")
        _tablesRepository.GetHistoryTables(sTableNames, " AND ENGINE = 'Aria' ").ForEach(
            Sub(tbls As TablesModel)
                If isTimeOver("0100", "0600") Then Exit Sub
                If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 8)) Then
                    InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
                End If
            End Sub)
    End Sub

    Private Sub jiwonConvert()
        If isTimeOver("0100", "0600") Then Exit Sub

        Dim sTableNames() As String = " 'ch', 'la', 'hch' ".Split(",")
        _tablesRepository.GetJiwonTables(sTableNames, "", "", " AND ENGINE = 'Aria' ").ForEach(
            Sub(tbls As TablesModel)
                If isTimeOver("0100", "0600") Then Exit Sub
                If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 6)) Then
                    InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
                End If
            End Sub)
    End Sub

    Private Sub sunapConvert()
        If isTimeOver("0100", "0600") Then Exit Sub

        Dim sTableNames() As String = " 'sn', 'st', 'sl', 'snlog' ".Split(",")
        _tablesRepository.GetSunapTables(sTableNames, "", "", " AND ENGINE = 'Aria' ").ForEach(
            Sub(tbls As TablesModel)
                If isTimeOver("0100", "0600") Then Exit Sub
                ' Sunap tables need a four-digit numeric suffix, unlike the six and eight digits
                ' used for the other groups.
                If IsNumeric(Microsoft.VisualBasic.Right(tbls.TABLE_NAME, 4)) Then
                    InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
                End If
            End Sub)
    End Sub

    Private Sub jinryoConvert()
        If isTimeOver("0100", "0600") Then Exit Sub

        Dim sRes As String = " SELECT doctor_saup FROM doctor GROUP BY doctor_saup ORDER BY doctor_saup"
        Dim dt = DpQuery(Of Doctor)(Conn, sRes, WSREC.DBDir, "cs2002")

        For Each dr In dt
            ' Builds the same per-saup database name as the Saturday routine, but unquoted,
            ' because dataBaseConvert takes a plain database name.
            Dim sDir = If(UCase(WKSREC(dr.Saup).kSetup11) = "Y", WSREC.MisDir, WSREC.JinryoDir) & dr.Saup
            dataBaseConvert(sDir)
        Next
    End Sub

    Private Sub allDataBaseConvert()
        If isTimeOver("0100", "0600") Then Exit Sub

        ' Collects Aria tables across every database before converting any, so an empty result can
        ' be recognised as "nothing left".
        Dim atbls As New List(Of TablesModel)
        _databasesRepository.GetDataBases().ForEach(
            Sub(dbs As DataBasesModel)
                getDataBaseTables(atbls, dbs.SCHEMA_NAME)
            End Sub)

        If atbls.Count = 0 Then
            ' With no Aria tables anywhere, conversion is marked complete without running any
            ' ALTER.
            InnoDB사용.InnoDB변환완료 = True
            Exit Sub
        End If

        For Each tbls In atbls
            ' Here Exit Sub leaves the whole method, so InnoDB변환완료 is set only when the loop
            ' finishes every table before the time check trips.
            If isTimeOver("0100", "0600") Then Exit Sub
            InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
        Next

        InnoDB사용.InnoDB변환완료 = True
    End Sub

    Private Sub dataBaseConvert(dbName As String)
        If isTimeOver("0100", "0600") Then Exit Sub

        _tablesRepository.GetDataBaseTables(dbName, " AND ENGINE = 'Aria' ").ForEach(
            Sub(tbls As TablesModel)
                If isTimeOver("0100", "0600") Then Exit Sub
                InnoDbConvert(tbls.TABLE_SCHEMA, tbls.TABLE_NAME)
            End Sub)
    End Sub

    Private Sub getDataBaseTables(atbls As List(Of TablesModel),
                                  dbName As String)
        Dim tbls = _tablesRepository.GetDataBaseTables(dbName, " AND ENGINE = 'Aria' ")
        ' A Nothing or empty result adds nothing, so atbls never receives a null range.
        If tbls Is Nothing OrElse tbls.Count < 1 Then Exit Sub
        atbls.AddRange(tbls)
    End Sub

    Private Sub durListAlterTable()
        Dim sQuery As String = ""
        '------------------------------ emrdlindex_00
        If Not _tablesRepository.existTableIndex(WSREC.DBDir, "durlist", "emrdlindex_00") Then
            ' The same ALTER also makes dl_computer and dl_etc6 NOT NULL, so this succeeds only if
            ' no existing row holds NULL in those columns.
            sQuery = " 
        ALTER TABLE durlist 
        MODIFY dl_computer VARCHAR(100) NOT NULL,
        MODIFY dl_etc6 VARCHAR(10) NOT NULL,
        ADD INDEX emrdlindex_00 ( dl_send, dl_computer, dl_ymd, dl_etc6 ) "

            Try
                My_EXECUTE_TIMEOUT(Conn, sQuery, WSREC.DBDir, 10800)

            Catch ex As Exception
                Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
                Ref.PelnodexLogs.LoggingErrorAsync(sEx)
            End Try
        End If

        '------------------------------------- dlindex_00
        If Not _tablesRepository.existTableIndex(WSREC.DBDir, "durlist", "dlindex_00") Then
            sQuery = " 
      ALTER TABLE durlist 
      MODIFY dl_etc7 VARCHAR(1) NOT NULL DEFAULT '0',
      ADD INDEX dlindex_00 ( dl_etc7, dl_ymd ) "

            Try
                My_EXECUTE_TIMEOUT(Conn, sQuery, WSREC.DBDir, 10800)

            Catch ex As Exception
                Dim sEx As New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sQuery)
                Ref.PelnodexLogs.LoggingErrorAsync(sEx)
            End Try
        End If
    End Sub

    Public Sub alterTables()
    End Sub

    ''' <summary>
    ''' Daily schema maintenance; it currently consists of the durlist index changes.
    ''' </summary>
    Public Sub alterTablesDay()
        durListAlterTable()
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' 중복 호출 검색

    ''' <summary>
    ''' Managed cleanup happens only when disposing is True; the flag is set in every case, so later
    ''' calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                _db.Dispose()
                _db = Nothing

                _ctList?.Clear()
                _ctList = Nothing

                ' The repositories are dropped but not disposed here; they share Conn, which
                ' closes with _db.
                _tablesRepository = Nothing
                _databasesRepository = Nothing
            End If
        End If
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' 이 코드를 변경하지 마십시오. 위의 Dispose(disposing As Boolean)에 정리 코드를 입력하십시오.
        Dispose(True)
        ' No finalizer is declared in this class; the call still follows the standard dispose
        ' pattern.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
