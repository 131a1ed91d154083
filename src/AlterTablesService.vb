' Runs one-shot database maintenance jobs, using tablechecklog rows as markers so each job runs
' once per key instead of on every call to Start. Each job builds a key and checks for its marker.
' If there is none, it deletes stale markers with the same prefix, writes its own marker and only
' then starts repository work on a background task that is not awaited, so a job that fails still
' counts as done. Nothing runs unless _demonCom.IsDemonCom is true.
Imports pelnodexDemonCom.Controllers
Imports pelnodexModCommon
Imports pelnodexModCommon.BaseListData
Imports pelnodexModCommon.Logics

Public Class AlterTablesService

    Private _demonCom As DemonComService

    Sub New()
        _demonCom = New DemonComService("AlterTables", "테이블변경", 1200)
    End Sub

    ''' <summary>
    ''' Writes a marker with kcl_etc1 set to '1', the value TableCheckLogExists and
    ''' tableCheckLogClear filter on; the optional handle is stored in kcl_etc2.
    ''' </summary>
    Private Sub TableCheckLogInsert(ByVal Version As String, Optional ByVal tHandle As String = "")


        Dim Sql = $" 
      REPLACE INTO tablechecklog 
      (kcl_version, kcl_computer, kcl_user, kcl_etc1, kcl_etc2) 
      VALUES 
      ('{Version}', '{SqlStr(My.Computer.Name, 0)}', 'administrator', '1', '{tHandle}' ) "

        My_EXECUTE(myCon, Sql, "")
    End Sub

    ''' <summary>
    ''' Matches the exact version and fills the ByRef outputs from the first row, where &amp; ""
    ''' turns a null column into an empty string; the outputs stay unchanged when no row is found.
    ''' </summary>
    Private Function TableCheckLogExists(ByVal Version As String, Optional ByRef oComputer As String = "", Optional ByRef oHandle As String = "") As Boolean
        Dim RTNISEXISTS As Boolean = False
        Dim Sql = " SELECT kcl_computer, kcl_etc2 FROM tablechecklog "
        Sql &= " WHERE kcl_version = '" & Version & "' "
        Sql &= " AND kcl_etc1 = '1' "

        Dim dt = My_SELECT(myCon, Sql, WSREC.DBDir)
        If 0 < dt.Rows.Count Then
            oComputer = Trim(dt.Rows(0)!kcl_computer & "")
            oHandle = Trim(dt.Rows(0)!kcl_etc2 & "")
            RTNISEXISTS = True
        End If

        dt.Dispose()
        dt = Nothing

        Return RTNISEXISTS
    End Function

    ''' <summary>
    ''' Deletes markers 14 days old or older; Version is used as a LIKE prefix, so a job prefix
    ''' limits the purge to that job, while a blank Version purges old markers of every job.
    ''' </summary>
    Private Sub tableCheckLogClear(Optional ByVal Version As String = "")

        Dim FourteenDaysAgo As Date = Now.AddDays(-14)

        Dim Sql As String = " DELETE FROM tablechecklog 
      WHERE kcl_etc1 = '1'
      AND kcl_date <= '" & Format(FourteenDaysAgo, "yyyy-MM-dd HH:mm:ss") & "' "

        If Trim(Version) <> "" Then
            Sql &= vbLf & " AND kcl_version LIKE '" & Version & "%' "
        End If

        My_EXECUTE(myCon, Sql, "")
    End Sub

    ''' <summary>
    ''' Counts as running when a marker exists from another computer, or from this computer under
    ''' the same window handle; a marker from this computer with a different handle returns False,
    ''' so a restarted process reruns that key.
    ''' </summary>
    Private Function isActing(ByVal key As String, ByVal tHandle As String) As Boolean
        Dim tComputerName = ""
        Dim oHandle = ""
        Dim myComputerName = SqlStr(My.Computer.Name, 0)

        Dim isExists = TableCheckLogExists(key, tComputerName, oHandle)
        If isExists AndAlso Trim(myComputerName) <> Trim(tComputerName) Then
            Return True
        ElseIf isExists AndAlso Trim(tHandle) = Trim(oHandle) Then
            Return True
        End If

        Return False
    End Function

#Region " 테이블 변경 루틴 "
    Sub Start()
        If _demonCom.IsDemonCom Then
            monthTableConv()
            alterTables()
            alterTablesDay()
            optimizeTables()
            innodbConversionTables()
        End If
    End Sub

    Private Sub monthTableConv()
        Dim NowHour = Now.Hour
        ' Rounds the hour up to a multiple of four, giving one run per four-hour bucket per day:
        ' hour 13 gives (12\4+1)*4 = 16, hour 4 gives 4, and hour 0 also gives 4 because -1\4
        ' truncates to 0.
        Dim TermHour = ((NowHour - 1) \ 4 + 1) * 4
        Dim key = $"altertbls_{Now():yyMMdd}{TermHour}"

        If Not TableCheckLogExists(key) Then
            tableCheckLogClear("altertbls_")
            TableCheckLogInsert(key)
            Task.Run(Sub()
                         Using repo = New AlterTablesRepository()
                             repo.AlterAllTables()
                         End Using
                     End Sub)
        End If
    End Sub

    Private Sub alterTables()
        Dim CurrentTime = Format(Date.Now, "HHmm")
        ' Fixed-width HHmm strings compare in time order, so this is the window 01:00 to 06:00
        ' inclusive.
        If CurrentTime >= "0100" And CurrentTime <= "0600" Then
            Dim Version = "altertables20250325"
            Dim tHandle = CStr(CInt(frmClickDemon.Handle))
            ' With a constant key this job runs once; only a new constant makes it run again, and
            ' the prefix clear then drops older keys of this job.
            If TableCheckLogExists(Version) = False Then
                tableCheckLogClear("altertables")
                TableCheckLogInsert(Version, tHandle)
                Task.Run(Sub()
                             Using repo = New AlterTablesRepository()
                                 repo.alterTables()
                             End Using
                         End Sub)

            End If
        End If
    End Sub

    Private Sub alterTablesDay()
        Dim CurrentTime = Format(Date.Now, "HHmm")
        If CurrentTime >= "1300" And CurrentTime <= "1330" Then
            Dim Version = "alttblsday20250806"
            Dim tHandle = CStr(CInt(frmClickDemon.Handle))
            If TableCheckLogExists(Version) = False Then
                tableCheckLogClear("alttblsday")
                TableCheckLogInsert(Version, tHandle)
                Task.Run(Sub()
                             Using repo = New AlterTablesRepository()
                                 repo.alterTablesDay()
                             End Using
                         End Sub)
            End If

        End If
    End Sub

    Private Sub optimizeTables()
        Dim Now As Date = Date.Now
        Dim CurrentTime = Format(Now, "HHmm")
        Dim weekNo As DayOfWeek = Now.DayOfWeek
        If CurrentTime >= "0100" And CurrentTime <= "0600" Then
            Dim Version = "opttables_" + Format(Now, "yyyyMMdd")
            Dim tHandle = CStr(CInt(frmClickDemon.Handle))
            ' Using isActing instead of a plain existence check lets this per-day key rerun after
            ' the process restarts with a new window handle.
            If isActing(Version, tHandle) = False Then
                tableCheckLogClear("opttables_") ' 로그 정리
                TableCheckLogInsert(Version, tHandle) ' 실행 로그 제작
                Task.Run(Sub()
                             Using repo = New AlterTablesRepository()
                                 repo.optimizeTables(weekNo)
                             End Using
                         End Sub)
            End If
        End If
    End Sub

    Private Sub innodbConversionTables()
        Dim Now As Date = Date.Now
        Dim CurrentTime = Format(Now, "HHmm")
        If InnoDB사용.InnoDB사용여부 AndAlso InnoDB사용.InnoDB변환완료 = False AndAlso (CurrentTime >= "0100" And CurrentTime <= "0600") Then
            Dim Key = "innodbconv_" & Format(Now, "yyyyMMdd")
            Dim tHandle As String = CStr(CInt(frmClickDemon.Handle))
            If isActing(Key, tHandle) = False Then
                tableCheckLogClear("innodbconv_")
                TableCheckLogInsert(Key, tHandle)
                Task.Run(Sub()
                             Using repo = New AlterTablesRepository()
                                 repo.InnoDBConversionTables()
                             End Using
                         End Sub)
            End If
        End If
    End Sub
#End Region

End Class
