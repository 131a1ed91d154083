Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports Dapper
Imports MySql.Data.MySqlClient
Imports pelnodexVarSetup.clsVarSetup

Namespace pelnodexModCommon

    ''' <summary>
    ''' Shared state and helpers of the maker's programs: the local database connection (myCon), the settings records
    ''' (WSREC, WKSREC), SuClient.ini, the database helpers (My_SELECT, Dapper-style DpQuery …) and small utilities.
    ''' </summary>
    Public Module modCommon

        Public myCon As MySqlConnection
        Public WSREC As New WSRECType
        Public WKSREC As WKSRECType() = NewSites()
        Public COMNAME As String = ""
        Public BasePath As String = ""

        Private ReadOnly Ks As Encoding = Encoding.GetEncoding(949)

#Region "Settings object (part of modBaseList)"
        ''' <summary>The baselist settings object; modBaseList holds and loads it.</summary>
        Public ReadOnly Property BaseListR As BaseListSettings
            Get
                Return modBaseList.BaseListR
            End Get
        End Property

        Public Sub BaseListDataRead()
            modBaseList.BaseListDataRead()
        End Sub
#End Region

#Region "SuClient.ini and INI files"
        ''' <summary>SuClient.ini beside the program (BasePath, else the start-up folder).</summary>
        Private Function SuClientIni() As String
            Return Path.Combine(If(String.IsNullOrEmpty(BasePath), Application.StartupPath, BasePath), "SuClient.ini")
        End Function

        ''' <summary>A value of a Windows INI file in code page 949; "" for a missing file, section or key.</summary>
        Public Function IniFile_Read(iniPath As String, section As String, key As String) As String
            Dim lines As String()
            Try
                lines = File.ReadAllLines(iniPath, Ks)
            Catch
                Return ""
            End Try
            Dim inSection = False
            For Each raw In lines
                Dim t = raw.Trim()
                If t.StartsWith("[") AndAlso t.Contains("]") Then
                    inSection = String.Equals(t.Substring(1, t.IndexOf("]"c) - 1).Trim(), section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso Not t.StartsWith(";") Then
                    Dim p = t.IndexOf("="c)
                    If p > 0 AndAlso String.Equals(t.Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                        Dim v = t.Substring(p + 1).Trim()
                        If v.Length >= 2 AndAlso v.StartsWith("""") AndAlso v.EndsWith("""") Then v = v.Substring(1, v.Length - 2)
                        Return v
                    End If
                End If
            Next
            Return ""
        End Function

        ''' <summary>Sets a value in a Windows INI file (code page 949), creating the file, section or key; the rest stays.</summary>
        Public Sub IniFile_Write(iniPath As String, section As String, key As String, value As String)
            Try
                Dim lines As New List(Of String)
                Try
                    lines.AddRange(File.ReadAllLines(iniPath, Ks))
                Catch ex As FileNotFoundException
                End Try
                Dim entry = key & "=" & value
                Dim start = -1
                For i = 0 To lines.Count - 1
                    If IsSection(lines(i), section) Then start = i : Exit For
                Next
                If start < 0 Then
                    If lines.Count > 0 AndAlso lines(lines.Count - 1).Trim() <> "" Then lines.Add("")
                    lines.Add("[" & section & "]")
                    lines.Add(entry)
                Else
                    Dim last = start
                    Dim found = False
                    For i = start + 1 To lines.Count - 1
                        Dim t = lines(i).Trim()
                        If t.StartsWith("[") AndAlso t.Contains("]") Then Exit For
                        Dim p = t.IndexOf("="c)
                        If p > 0 AndAlso Not t.StartsWith(";") AndAlso String.Equals(t.Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                            lines(i) = entry : found = True : Exit For
                        End If
                        If t <> "" Then last = i
                    Next
                    If Not found Then lines.Insert(last + 1, entry)
                End If
                File.WriteAllText(iniPath, String.Join(vbCrLf, lines) & vbCrLf, Ks)
            Catch ex As Exception
                ErrLog2("IniFile_Write " & iniPath & " [" & section & "] " & key & ": " & ex.Message, False)
            End Try
        End Sub

        Private Function IsSection(line As String, section As String) As Boolean
            Dim t = line.Trim()
            Return t.StartsWith("[") AndAlso t.Contains("]") AndAlso
                String.Equals(t.Substring(1, t.IndexOf("]"c) - 1).Trim(), section, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>A value of SuClient.ini.</summary>
        Public Function clientSetupRead(section As String, key As String) As String
            Return IniFile_Read(SuClientIni(), section, key)
        End Function
#End Region

#Region "Connections"
        Private Function MariaConString(server As String, port As String, user As String, pwd As String, db As String) As String
            Dim b As New MySqlConnectionStringBuilder()
            b.Server = server
            b.Port = If(IsNumeric(port), CUInt(port), 3306UI)
            b.UserID = user
            b.Password = pwd
            b.Database = db
            b.CharacterSet = "utf8mb4"
            b("SslMode") = "None"
            b.AllowUserVariables = True
            b.ConvertZeroDateTime = True
            b.PersistSecurityInfo = True
            Return b.ConnectionString
        End Function

        ''' <summary>
        ''' Opens myCon, the local clinic database, from SuClient.ini [0002] (02 server, 03 port, 04 user, 05 password,
        ''' 106 database), then reads the settings (setupRead). False when it cannot connect: the caller retries.
        ''' </summary>
        Public Function DbConLoad2(Optional flag As Boolean = True) As Boolean
            Try
                Dim ini = SuClientIni()
                Dim server = IniFile_Read(ini, "0002", "02")
                If server = "" Then
                    ErrLog2("DbConLoad2: SuClient.ini [0002] 02 (server) is empty", False)
                    Return False
                End If
                Dim db = IniFile_Read(ini, "0002", "106")
                If db = "" Then db = "cs2002"
                Dim con As New MySqlConnection(MariaConString(server, IniFile_Read(ini, "0002", "03"),
                                                              IniFile_Read(ini, "0002", "04"), IniFile_Read(ini, "0002", "05"), db))
                con.Open()
                Dim old = myCon
                myCon = con
                If old IsNot Nothing Then old.Dispose()
                setupRead()
                Return True
            Catch ex As Exception
                ErrLog2("DbConLoad2: " & ex.Message, False)
                Return False
            End Try
        End Function

        ''' <summary>Opens a connection to the vendor server's database cpm (SuClient.ini [Server]); "Y" when open, else "N".</summary>
        Public Function ServerConnectMariaDB(ByRef con As MySqlConnection) As String
            Try
                Dim ini = SuClientIni()
                con = New MySqlConnection(MariaConString(IniFile_Read(ini, "Server", "IP"), IniFile_Read(ini, "Server", "PORT"),
                                                         IniFile_Read(ini, "Server", "ID"), IniFile_Read(ini, "Server", "PWD"), "cpm"))
                con.Open()
                Return "Y"
            Catch ex As Exception
                ErrLog2("ServerConnectMariaDB: " & ex.Message, False)
                Return "N"
            End Try
        End Function

        ''' <summary>Opens an ODBC connection to the vendor server (SuClient.ini [Server]); "Y" when open, else "N".</summary>
        Public Function ServerConnect(ByRef con As OdbcConnection, Optional port As String = "3306", Optional dbName As String = "") As String
            Try
                Dim ini = SuClientIni()
                Dim driver = IniFile_Read(ini, "Server", "ODBC")
                If driver = "" Then driver = "MariaDB Unicode"
                Dim p = IniFile_Read(ini, "Server", "PORT")
                If p = "" Then p = If(port = "", "3306", port)
                con = New OdbcConnection("DRIVER={" & driver & "};SERVER=" & IniFile_Read(ini, "Server", "IP") & ";PORT=" & p &
                                         ";UID=" & IniFile_Read(ini, "Server", "ID") & ";PWD=" & IniFile_Read(ini, "Server", "PWD") &
                                         ";DATABASE=" & If(dbName = "", "cpm", dbName) & ";")
                con.Open()
                Return "Y"
            Catch ex As Exception
                ErrLog2("ServerConnect: " & ex.Message, False)
                Return "N"
            End Try
        End Function

        ''' <summary>PACS server (MSSQL): NursePrt gives "server,id", the first three characters of VitalPrt the password.</summary>
        Public Function MSSQLConnection1(ByRef con As SqlConnection, password As String, server As String, userId As String) As Boolean
            Return MSSQLOpen(con, server, userId, password, "")
        End Function

        ''' <summary>SMS gateway (MSSQL): Setup220 database, Setup221 password, Setup222 "server,id".</summary>
        Public Function MSSQLConnection2(ByRef con As SqlConnection, dbName As String, password As String, server As String, userId As String) As Boolean
            Return MSSQLOpen(con, server, userId, password, dbName)
        End Function

        Private Function MSSQLOpen(ByRef con As SqlConnection, server As String, userId As String, password As String, dbName As String) As Boolean
            Try
                Dim b As New SqlConnectionStringBuilder()
                b.DataSource = Trim(server)
                b.UserID = Trim(userId)
                b.Password = password
                If Trim(dbName) <> "" Then b.InitialCatalog = Trim(dbName)
                b.ConnectTimeout = 5
                con = New SqlConnection(b.ConnectionString)
                con.Open()
                Return True
            Catch ex As Exception
                ErrLog2("MSSQL " & server & ": " & ex.Message, False)
                Return False
            End Try
        End Function
#End Region

#Region "Settings (setup table)"
        Private Function NewSites() As WKSRECType()
            Dim a(5) As WKSRECType
            For i = 0 To 5
                a(i) = New WKSRECType
            Next
            Return a
        End Function

        ''' <summary>Refills WSREC and WKSREC from the setup table and SuClient.ini.</summary>
        Public Sub setupRead()
            Dim ini = SuClientIni()
            WSREC.DBDir = IniFile_Read(ini, "0002", "106")
            If WSREC.DBDir = "" Then WSREC.DBDir = "cs2002"
            WSREC.DBEtc = IniFile_Read(ini, "0002", "01")
            WSREC.JinryoDir = "jinryo"
            WSREC.MisDir = "han"
            For Each name In {"Local", "HanbangYn", "Jaboyn", "ttsYn", "NursePrt", "VitalPrt", "PacsComplete", "MedihomeUsePC", "MedihomePCgubun"}
                Dim f = GetType(WSRECType).GetField(name)
                Dim v = IniFile_Read(ini, "WSREC", name)
                If f.FieldType Is GetType(Boolean) Then
                    f.SetValue(WSREC, v.ToUpper() = "Y" OrElse v = "1")
                Else
                    f.SetValue(WSREC, v)
                End If
            Next

            If myCon Is Nothing OrElse myCon.State <> ConnectionState.Open Then Return
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Try
                SyncLock myCon
                    Using cmd As New MySqlCommand("SELECT su_kwamok, su_no, su_value FROM setup WHERE su_kwamok IN ('00','01','02','03','04')", myCon)
                        Using rd = cmd.ExecuteReader()
                            While rd.Read()
                                values(Trim(rd(0) & "") & "|" & Trim(rd(1) & "")) = rd(2) & ""
                            End While
                        End Using
                    End Using
                End SyncLock
            Catch ex As Exception
                ErrLog2("setupRead: " & ex.Message, False)
                Return
            End Try

            Dim read = Function(kwamok As String, no As String) As String
                           Dim v As String = Nothing
                           Return If(values.TryGetValue(kwamok & "|" & no, v), v, "")
                       End Function
            For Each f In GetType(WSRECType).GetFields()
                If f.Name.StartsWith("Setup") AndAlso IsNumeric(f.Name.Substring(5)) Then
                    f.SetValue(WSREC, read("00", Format(CInt(f.Name.Substring(5)), "000")))
                End If
            Next
            Dim sites = NewSites()
            For i = 1 To 4
                For Each f In GetType(WKSRECType).GetFields()
                    Dim no = f.Name
                    If no.StartsWith("kSetup") AndAlso IsNumeric(no.Substring(6)) Then no = Format(CInt(no.Substring(6)), "000")
                    f.SetValue(sites(i), read(Format(i, "00"), no))
                Next
            Next
            WKSREC = sites
        End Sub

        ''' <summary>su_value of a setup row ("" if none).</summary>
        Public Function ServerSetupRead(kwamok As String, no As String) As String
            Return QueryValue(myCon, "SELECT su_value FROM setup WHERE su_kwamok = @p0 AND su_no = @p1 LIMIT 1", kwamok, no)
        End Function
#End Region

#Region "Database helpers"
        ''' <summary>Switches con to dbName ("" keeps it); returns the database to switch back to, or Nothing.</summary>
        Private Function UseDb(con As DbConnection, dbName As String) As String
            If String.IsNullOrEmpty(dbName) OrElse con.State <> ConnectionState.Open Then Return Nothing
            Dim current = con.Database
            If String.Equals(current, dbName, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            con.ChangeDatabase(dbName)
            Return current
        End Function

        Private Sub BackDb(con As DbConnection, previous As String)
            If String.IsNullOrEmpty(previous) OrElse con.State <> ConnectionState.Open Then Return
            Try
                con.ChangeDatabase(previous)
            Catch ex As Exception
                ErrLog2("ChangeDatabase " & previous & ": " & ex.Message, False)
            End Try
        End Sub

        ''' <summary>
        ''' Runs body on con (locked) switched to dbName, then switches back. With a name, an error is logged as
        ''' "name: message : sql" and fallback returned; without one, it is thrown.
        ''' </summary>
        Friend Function OnDb(Of R)(con As DbConnection, dbName As String, sql As String, name As String, fallback As R, body As Func(Of R)) As R
            SyncLock con
                Dim previous As String = Nothing
                Try
                    previous = UseDb(con, dbName)
                    Return body()
                Catch ex As Exception When name IsNot Nothing
                    ErrLog2(name & ": " & ex.Message & " : " & sql, False)
                    Return fallback
                Finally
                    BackDb(con, previous)
                End Try
            End SyncLock
        End Function

        ''' <summary>The rows that the adapter fills on con (see My_SELECT).</summary>
        Private Function FillTable(name As String, con As DbConnection, sql As String, dbName As String, adapter As Func(Of DbDataAdapter)) As DataTable
            If con Is Nothing Then
                ErrLog2(name & ": no connection : " & sql, False)
                Return New DataTable
            End If
            Return OnDb(con, dbName, sql, name, New DataTable, Function()
                                                                   Dim dt As New DataTable
                                                                   Using da = adapter()
                                                                       da.Fill(dt)
                                                                   End Using
                                                                   Return dt
                                                               End Function)
        End Function

        ''' <summary>
        ''' Rows of a query (several ;-separated statements allowed). dbName "" = the connection's database; otherwise the
        ''' query runs in dbName and the connection goes back to its database after. On error: logged, empty table.
        ''' </summary>
        Public Function My_SELECT(con As MySqlConnection, sql As String, Optional dbName As String = "") As DataTable
            Return FillTable("My_SELECT", con, sql, dbName, Function() New MySqlDataAdapter(sql, con))
        End Function

        ''' <summary>Runs statements (see My_SELECT for dbName); errors are logged and swallowed.</summary>
        Public Sub My_EXECUTE(con As MySqlConnection, sql As String, Optional dbName As String = "")
            Try
                My_EXECUTE_TIMEOUT(con, sql, dbName, -1)
            Catch ex As Exception
                ErrLog2("My_EXECUTE: " & ex.Message & " : " & sql, False)
            End Try
        End Sub

        ''' <summary>Runs statements with a command timeout in seconds (-1 = the default); throws on failure.</summary>
        Public Sub My_EXECUTE_TIMEOUT(con As MySqlConnection, sql As String, dbName As String, timeoutSeconds As Integer)
            If con Is Nothing Then Throw New InvalidOperationException("no connection")
            OnDb(con, dbName, sql, Nothing, 0, Function()
                                                  Using cmd As New MySqlCommand(sql, con)
                                                      If timeoutSeconds >= 0 Then cmd.CommandTimeout = timeoutSeconds
                                                      Return cmd.ExecuteNonQuery()
                                                  End Using
                                              End Function)
        End Sub

        ''' <summary>The rows of a query as a reader (read into memory first, so the connection is free again).</summary>
        Public Function MyReader(con As MySqlConnection, sql As String, Optional dbName As String = "") As IDataReader
            Return My_SELECT(con, sql, dbName).CreateDataReader()
        End Function

        ''' <summary>My_SELECT on an ODBC connection.</summary>
        Public Function ODBC_SELECT(con As OdbcConnection, sql As String, Optional dbName As String = "") As DataTable
            Return FillTable("ODBC_SELECT", con, sql, dbName, Function() New OdbcDataAdapter(sql, con))
        End Function

        ''' <summary>First column of the first row as text ("" if none or on error); parameters @p0, @p1, ….</summary>
        Private Function QueryValue(con As MySqlConnection, sql As String, ParamArray args As Object()) As String
            If con Is Nothing Then Return ""
            Return OnDb(con, "", sql, "QueryValue", "", Function()
                                                          Using cmd As New MySqlCommand(sql, con)
                                                              For i = 0 To args.Length - 1
                                                                  cmd.Parameters.AddWithValue("@p" & i, args(i))
                                                              Next
                                                              Dim v = cmd.ExecuteScalar()
                                                              Return If(v Is Nothing OrElse IsDBNull(v), "", v.ToString())
                                                          End Using
                                                      End Function)
        End Function
#End Region

#Region "Dapper"
        Private ReadOnly MappedTypes As New HashSet(Of Type)

        ''' <summary>Maps a column to the property of its name, or of its name after the table prefix (puc_date → Date), case ignored.</summary>
        Private Sub MapType(t As Type)
            If t.IsValueType OrElse t Is GetType(String) OrElse t Is GetType(Object) Then Return
            SyncLock MappedTypes
                If Not MappedTypes.Add(t) Then Return
            End SyncLock
            SqlMapper.SetTypeMap(t, New CustomPropertyTypeMap(t, AddressOf FindProperty))
        End Sub

        Private Function FindProperty(t As Type, column As String) As PropertyInfo
            Const flags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
            Dim p = t.GetProperty(column, flags)
            If p Is Nothing AndAlso column.Contains("_") Then p = t.GetProperty(column.Substring(column.IndexOf("_"c) + 1), flags)
            Return If(p IsNot Nothing AndAlso p.CanWrite, p, Nothing)
        End Function

        ''' <summary>The parameter object for Dapper: Nothing or a String means no parameters.</summary>
        Private Function DpParam(param As Object) As Object
            Return If(TypeOf param Is String, Nothing, param)
        End Function

        ''' <summary>Rows mapped to T (@Name parameters from param's properties). On error: logged, empty list.</summary>
        Public Function DpQuery(Of T)(con As MySqlConnection, sql As String, Optional param As Object = Nothing, Optional dbName As String = "") As List(Of T)
            MapType(GetType(T))
            Return OnDb(con, dbName, sql, "DpQuery", New List(Of T), Function() SqlMapper.Query(Of T)(con, sql, DpParam(param)).ToList())
        End Function

        ''' <summary>The first row mapped to T, Nothing when there is none (or on error, logged).</summary>
        Public Function DpQueryFirst(Of T)(con As MySqlConnection, sql As String, Optional param As Object = Nothing, Optional dbName As String = "") As T
            MapType(GetType(T))
            Return OnDb(con, dbName, sql, "DpQueryFirst", CType(Nothing, T), Function() SqlMapper.QueryFirstOrDefault(Of T)(con, sql, DpParam(param)))
        End Function

        ''' <summary>The single row (or value) mapped to T; the default of T when there is none (or on error, logged).</summary>
        Public Function DpQuerySingle(Of T)(con As MySqlConnection, sql As String, Optional param As Object = Nothing, Optional dbName As String = "") As T
            MapType(GetType(T))
            Return OnDb(con, dbName, sql, "DpQuerySingle", CType(Nothing, T), Function() SqlMapper.QuerySingleOrDefault(Of T)(con, sql, DpParam(param)))
        End Function

        ''' <summary>Runs statements with @Name parameters; the number of rows affected (-1 on error, logged).</summary>
        Public Function DpExecute(con As MySqlConnection, sql As String, Optional param As Object = Nothing, Optional dbName As String = "") As Integer
            Return OnDb(con, dbName, sql, "DpExecute", -1, Function() SqlMapper.Execute(con, sql, DpParam(param)))
        End Function
#End Region

#Region "Tables"
        ''' <summary>Creates tableName in dbName ("" = the connection's database) from the shipped schema. dbDir is not used.</summary>
        Public Sub TableCreate(con As MySqlConnection, dbDir As String, dbName As String, tableName As String)
            Dim ddl = TableSchema.Find(tableName, "")
            If ddl Is Nothing Then
                ErrLog2("TableCreate: no definition for " & tableName, False)
                Return
            End If
            My_EXECUTE(con, TableSchema.CreateStatement(ddl, dbName, tableName))
        End Sub

        ''' <summary>Brings each listed table to its definition: adds the columns it lacks, or creates it when missing.</summary>
        Public Sub TableCreate(con As MySqlConnection, records As List(Of CreateTableRecord))
            For Each r In records
                Dim ddl = TableSchema.Find(r.TableName, r.TableType)
                If ddl Is Nothing Then
                    ErrLog2("TableCreate: no definition for " & r.TableName, False)
                    Continue For
                End If
                Dim have = My_SELECT(con, "SELECT COLUMN_NAME FROM information_schema.columns WHERE TABLE_SCHEMA = '" &
                                     MySqlHelper.EscapeString(r.TableSchema) & "' AND TABLE_NAME = '" & MySqlHelper.EscapeString(r.TableName) & "'")
                If have.Rows.Count = 0 Then
                    My_EXECUTE(con, TableSchema.CreateStatement(ddl, r.TableSchema, r.TableName))
                    Continue For
                End If
                Dim existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each row As DataRow In have.Rows
                    existing.Add(row(0) & "")
                Next
                Dim previous As String = Nothing
                For Each col In TableSchema.Columns(ddl)
                    If Not existing.Contains(col.Key) Then
                        Dim sql = "ALTER TABLE `" & r.TableSchema & "`.`" & r.TableName & "` ADD COLUMN " & col.Value &
                                  If(previous Is Nothing, " FIRST", " AFTER `" & previous & "`") &
                                  If(col.Value.ToUpper().Contains("AUTO_INCREMENT"), ", ADD KEY (`" & col.Key & "`)", "")
                        Try
                            My_EXECUTE_TIMEOUT(con, sql, "", -1)
                        Catch ex As Exception
                            ErrLog2("TableCreate: " & ex.Message & " : " & sql, False)
                            Continue For
                        End Try
                    End If
                    previous = col.Key
                Next
            Next
        End Sub

        ''' <summary>True when the table exists in dbName ("" = myCon's database).</summary>
        Public Function TableExists(dbName As String, tableName As String) As Boolean
            Return Val(QueryValue(myCon, "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = IF(@p0 = '', DATABASE(), @p0) AND table_name = @p1",
                                  If(dbName, ""), tableName)) > 0
        End Function
#End Region

#Region "Lookups"
        ''' <summary>The name of a bsbase station (bsb_stationname) of the given index and code; "" if none.</summary>
        Public Function bsBaseNameSeek(index As String, code As String) As String
            Return QueryValue(myCon, "SELECT bsb_stationname FROM bsbase WHERE bsb_index = @p0 AND bsb_station = @p1 LIMIT 1", index, code)
        End Function

        ''' <summary>The licence number (doctor_meonheo) of the doctor with that code who works on ymd; "" if none.</summary>
        Public Sub doctorMeonheoSeek(jinchal As String, ymd As String, ByRef meonheo As String)
            Dim day = New String((ymd & "").Where(Function(c) Char.IsDigit(c)).ToArray())
            If day.Length > 8 Then day = day.Substring(0, 8)
            meonheo = QueryValue(myCon, "SELECT doctor_meonheo FROM doctor WHERE doctor_code = @p0 " &
                                 "AND (@p1 = '' OR (doctor_ymd <= @p1 AND (doctor_jungji = '' OR doctor_jungji >= @p1))) " &
                                 "ORDER BY doctor_ymd DESC LIMIT 1", Trim(jinchal), day)
        End Sub

        ''' <summary>Sets COMNAME to this computer's name, upper-cased.</summary>
        Public Sub ComNameSeek()
            COMNAME = Environment.MachineName.ToUpper()
        End Sub

        ''' <summary>The first IPv4 address the name resolves to; "" if none.</summary>
        Public Function ComputerIPSeek(computerName As String) As String
            Try
                For Each a In Dns.GetHostAddresses(computerName)
                    If a.AddressFamily = AddressFamily.InterNetwork Then Return a.ToString()
                Next
            Catch ex As Exception
                ErrLog2("ComputerIPSeek " & computerName & ": " & ex.Message, False)
            End Try
            Return ""
        End Function

        ''' <summary>The MAC address (XX-XX-XX-XX-XX-XX) of the local network interface holding that IPv4 address; "" if none.</summary>
        Public Function getMACAddressFromIP(ip As String) As String
            Try
                For Each nic In NetworkInterface.GetAllNetworkInterfaces()
                    For Each u In nic.GetIPProperties().UnicastAddresses
                        If u.Address.AddressFamily = AddressFamily.InterNetwork AndAlso u.Address.ToString() = Trim(ip) Then
                            Return String.Join("-", nic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                        End If
                    Next
                Next
            Catch ex As Exception
                ErrLog2("getMACAddressFromIP: " & ex.Message, False)
            End Try
            Return ""
        End Function
#End Region

#Region "Column encryption"
        ' The clinic database keeps resident numbers in plain text here: the HIRA crypto module that the encryption types
        ' name is a Windows DLL, not available, so these helpers leave values as they are.

        ''' <summary>The SQL expression that reads a column, ending in a space (callers append "as alias"); with alias, "column AS alias".</summary>
        Public Function Decryptsql(column As String, Optional [alias] As String = "") As String
            Return If([alias] = "", column & " ", column & " AS " & [alias])
        End Function

        ''' <summary>The SQL literal of a value to compare with an encrypted column: the quoted, escaped value.</summary>
        Public Function Encryptsql(value As String) As String
            Return "'" & MySqlHelper.EscapeString(value & "") & "'"
        End Function

        ''' <summary>The plain value of a column of the given encryption type (blank or "0" = not encrypted).</summary>
        Public Function DecryptValue(value As String, encType As String) As String
            Return value
        End Function
#End Region

#Region "Utilities"
        ''' <summary>MessageBox.Show; iconType 1 Information, 2 Question, 3 Exclamation, 4 Error, else none.</summary>
        Public Function Msg(text As String, buttons As MessageBoxButtons, Optional iconType As Integer = 1, Optional title As String = "") As DialogResult
            Dim icon = MessageBoxIcon.None
            Select Case iconType
                Case 1 : icon = MessageBoxIcon.Information
                Case 2 : icon = MessageBoxIcon.Question
                Case 3 : icon = MessageBoxIcon.Exclamation
                Case 4 : icon = MessageBoxIcon.Error
            End Select
            Return MessageBox.Show(text, title, buttons, icon)
        End Function

        ''' <summary>Appends "yyyy-MM-dd HH:mm:ss message" to ErrLog.log in the program's folder; never throws.</summary>
        Public Sub ErrLog2(message As String, Optional flag As Boolean = False)
            Try
                SyncLock Ks
                    File.AppendAllText(Path.Combine(Application.StartupPath, "ErrLog.log"),
                                       Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & message & vbCrLf, Encoding.UTF8)
                End SyncLock
            Catch
            End Try
        End Sub

        ''' <summary>Byte length of the text in code page 949 (Korean characters count 2).</summary>
        Public Function HLen(s As String) As Integer
            Return If(s Is Nothing, 0, Ks.GetByteCount(s))
        End Function

        ''' <summary>values(index), or Nothing when there is no such element.</summary>
        Public Function [Get](values As String(), index As Integer) As String
            If values Is Nothing OrElse index < 0 OrElse index >= values.Length Then Return Nothing
            Return values(index)
        End Function

        ''' <summary>
        ''' An instance of the public class named className (case ignored) of an assembly in the program's folder, for
        ''' late-bound calls; Nothing (logged) when it cannot be loaded.
        ''' </summary>
        Public Function DllReflection(fileName As String, className As String) As Object
            Try
                Dim asm = Assembly.LoadFile(Path.Combine(Application.StartupPath, fileName))
                For Each t In asm.GetExportedTypes()
                    If String.Equals(t.Name, className, StringComparison.OrdinalIgnoreCase) Then Return Activator.CreateInstance(t)
                Next
                ErrLog2("DllReflection: " & fileName & " has no class " & className, False)
            Catch ex As Exception
                ErrLog2("DllReflection " & fileName & " " & className & ": " & ex.Message, False)
            End Try
            Return Nothing
        End Function

        Public Function DllRef(fileName As String, className As String) As Object
            Return DllReflection(fileName, className)
        End Function

        ''' <summary>Writes the GZip-decompressed bytes to the file.</summary>
        Public Sub DecompressFile_FromByte(data As Byte(), filePath As String)
            Using input As New GZipStream(New MemoryStream(data), CompressionMode.Decompress)
                Using output As New FileStream(filePath, FileMode.Create)
                    input.CopyTo(output)
                End Using
            End Using
        End Sub

        ''' <summary>Opening a Windows firewall port is Windows-only: False, so the caller falls back to its own way.</summary>
        Public Function OpenFirewallPort(port As Integer) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' The sync with the HIRA DUR broker talks only to the HIRA DUR software (Windows programs, not here): it is
        ''' logged and skipped.
        ''' </summary>
        Public Sub HIRADURSync(yoyangKiho As String)
            ErrLog2("HIRADURSync " & yoyangKiho & ": the HIRA DUR software is not available here", False)
        End Sub
#End Region

    End Module

End Namespace
