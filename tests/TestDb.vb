<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests' database: the MariaDB instance of their own that tests/run.sh starts, with the databases built
''' from the shipped schema, and the SuClient.ini that run.sh writes beside the program in the tests' folder.
''' </summary>
Friend Module TestDb
    Friend ReadOnly ConnectionString As String = "Server=127.0.0.1;Port=" & IniFile_Read(Application.StartupPath & "\SuClient.ini", "0002", "03") &
        ";Uid=app;Pwd=app;Database=cs2002;SslMode=None;AllowUserVariables=True;CharSet=utf8mb4"
    Private opened As Boolean

    ''' <summary>Opens the program's own connection (modCommon.myCon) from SuClient.ini, as frmClickDemon_Load does.</summary>
    Friend Sub OpenProgramConnection()
        If opened AndAlso myCon IsNot Nothing AndAlso myCon.State = ConnectionState.Open Then Return
        BasePath = Application.StartupPath
        Assert.True(DbConLoad2(True))
        ComNameSeek()
        opened = True
    End Sub

    Friend Sub Exec(sql As String, ParamArray values() As Object)
        Rows(sql, values)
    End Sub

    Friend Function Rows(sql As String, ParamArray values() As Object) As DataTable
        Using con As New MySqlConnection(ConnectionString)
            con.Open()
            Using cmd As New MySqlCommand(sql, con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader())
                Return dt
            End Using
        End Using
    End Function

    Friend Function Value(sql As String, ParamArray values() As Object) As String
        Dim dt = Rows(sql, values)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0) & "")
    End Function

    ''' <summary>Writes a setup row (su_kwamok '00' unless given) and reloads WSREC/WKSREC through setupRead.</summary>
    Friend Sub SetSetup(no As String, value As String, Optional kwamok As String = "00")
        Exec("REPLACE INTO setup (su_kwamok, su_no, su_value) VALUES (@p0, @p1, @p2)", kwamok, no, value)
        setupRead()
    End Sub

    Friend Sub SetBaseList(gubun As String, code As String, myung As String)
        Exec("REPLACE INTO baselist (bl_gubun, bl_code, bl_myung) VALUES (@p0, @p1, @p2)", gubun, code, myung)
    End Sub
End Module
