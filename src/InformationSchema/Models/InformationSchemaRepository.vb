' Queries MySQL's information_schema to list schemas, find tables by name pattern and suffix
' range, and read table metadata such as auto-increment columns, indexes, data length, engine and
' CREATE statements. Each repository uses a MySqlConnection passed to its constructor. Queries run
' through the modCommon helpers, and each returned row becomes a model filled by
' DataReaderEx.SetProperties. Single string values are escaped with SqlEsc, and identifiers are
' quoted with QuoteIdent. The dbs and tns arrays and the optional Sql suffixes are inserted as
' given, so callers must pass them already quoted, e.g. {"'ch'", "'hch'"}.
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon
Imports ConvenientLib.Common.Sqls
Imports System.Data
Namespace InformationSchema.Models

    Public Class DataBasesModel

        Public Property SCHEMA_NAME As String

        Sub New()
        End Sub

        ''' <summary>
        ''' Fills the properties from the current row of an open reader.
        ''' </summary>
        Sub New(dr As IDataReader)
            DataReaderEx.SetProperties(Me, dr)
        End Sub
    End Class

    Public Class TablesModel

        Public Property TABLE_SCHEMA As String
        Public Property TABLE_NAME As String

        Sub New()
        End Sub

        Sub New(dr As IDataReader)
            DataReaderEx.SetProperties(Me, dr)
        End Sub
    End Class

    Public Class DataBasesRepository
        Private ReadOnly _conn As MySqlConnection

        ' Constructor for dependency injection.
        Public Sub New(conn As MySqlConnection)
            _conn = conn
        End Sub

        Public Function GetDataBases() As List(Of DataBasesModel)

            ' The system schemas mysql and information_schema, plus test, are left out.
            Dim Sql = "        
        SELECT 
          SCHEMA_NAME 
        FROM 
          information_schema.schemata 
        WHERE schema_name <> 'mysql'
        AND schema_name <> 'information_schema' 
        AND schema_name <> 'test' "

            Using dr = modCommon.MyReader(_conn, Sql, "mysql")
                Dim lst As New List(Of DataBasesModel)
                While dr.Read()
                    lst.Add(New DataBasesModel(dr))
                End While
                Return lst
            End Using
        End Function

    End Class

    Public Class TablesRepository
        Private ReadOnly _conn As MySqlConnection

        ' Constructor for dependency injection.
        Public Sub New(conn As MySqlConnection)
            _conn = conn
        End Sub

        ''' <summary>
        ''' Nothing becomes "" so the interpolated literal becomes '' instead of failing. The result
        ''' is only meant to go inside single quotes.
        ''' </summary>
        Private Shared Function SqlEsc(value As String) As String
            If value Is Nothing Then Return ""
            Return MySqlHelper.EscapeString(value)
        End Function

        ''' <summary>
        ''' Wraps a name in backticks and doubles any backtick inside it; for example, a`b becomes
        ''' `a``b`.
        ''' </summary>
        Private Shared Function QuoteIdent(value As String) As String
            If value Is Nothing Then value = ""
            Return "`" & value.Replace("`", "``") & "`"
        End Function

        Public Function GetChTablesOfJiwon() As List(Of TablesModel)

            ' Matches tables in cs2002 named "ch" plus six characters or "hch" plus six
            ' characters. Because the lengths are fixed, the >= test compares only the trailing
            ' six characters: 'ch199412' is excluded and 'ch199502' is included.
            Dim Sql = "
SELECT
	TABLE_SCHEMA, TABLE_NAME
FROM
	information_schema.tables
WHERE
	TABLE_SCHEMA = 'cs2002'
AND (
	(TABLE_NAME LIKE 'ch%'
	AND TABLE_NAME >= 'ch199501'
	AND LENGTH(TABLE_NAME) = 8)
  AND CAST(MID(TABLE_NAME, 3) AS INTEGER)
	OR (TABLE_NAME LIKE 'hch%'
		AND TABLE_NAME >= 'hch199501'
		AND LENGTH(TABLE_NAME) = 9)
    AND CAST(MID(TABLE_NAME, 4) AS INTEGER)
);"

            Using dr = modCommon.MyReader(_conn, Sql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        ''' <summary>
        ''' Same rule for "la" tables.
        ''' </summary>
        Public Function GetLaTablesOfJiwon() As List(Of TablesModel)

            ' Unlike the ch query, only the eight-character form is matched; there is no
            ' h-prefixed alternative.
            Dim Sql = "
SELECT
	TABLE_SCHEMA, TABLE_NAME
FROM
	information_schema.tables
WHERE
	TABLE_SCHEMA = 'cs2002'
AND (
	(TABLE_NAME LIKE 'la%'
	AND TABLE_NAME >= 'la199501'
	AND LENGTH(TABLE_NAME) = 8)
);"

            Using dr = modCommon.MyReader(_conn, Sql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetJinryoTables(ByVal kind As String) As List(Of TablesModel)

            ' With LENGTH fixed at 8, only a two-character kind leaves room for the six trailing
            ' characters compared against kind & "199501".
            Dim Sql = $"
SELECT
    TABLE_SCHEMA, TABLE_NAME
FROM
	information_schema.tables
WHERE
	TABLE_SCHEMA IN ('jinryo01', 'jinryo02', 'jinryo03', 'han01', 'han02', 'han03')
AND (
	TABLE_NAME LIKE '{SqlEsc(kind)}%'
	AND TABLE_NAME >= '{SqlEsc(kind)}199501'
	AND LENGTH(TABLE_NAME) = 8
);"

            Using dr = modCommon.MyReader(_conn, Sql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetJinryoTablesFromTerm(dbs() As String, tns() As String, Sym As String, Eym As String) As List(Of TablesModel)
            ' A table matches when its first two or three characters are in tns. Its last six
            ' characters must also fall between Sym and Eym, both ends included. For example, tns
            ' "'hch'" with Sym 202301 and Eym 202312 matches hch202306, but not ch202306.
            Dim Sql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA IN ({Join(dbs, ", ")})
          AND ( LEFT(TABLE_NAME, 2) IN ({Join(tns, ", ")}) OR LEFT(TABLE_NAME, 3) IN ({Join(tns, ", ")}) )
	      AND RIGHT(TABLE_NAME, 6) >= '{SqlEsc(Sym)}'
          AND RIGHT(TABLE_NAME, 6) <= '{SqlEsc(Eym)}'
	      AND LENGTH(TABLE_NAME) IN ( 8, 9 )
        ;"

            Using dr = modCommon.MyReader(_conn, Sql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetHistoryTables(tns() As String, Optional Sql As String = "") As List(Of TablesModel)
            ' Prefixes are one or two characters long, and names are 9 or 10 characters.
            Dim lstSql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA IN ('cs2002')
          AND ( LEFT(TABLE_NAME, 1) IN ({Join(tns, ", ")}) OR LEFT(TABLE_NAME, 2) IN ({Join(tns, ", ")}) )
	      AND LENGTH(TABLE_NAME) IN ( 9, 10 ) "

            If Trim(Sql) <> "" Then
                ' The suffix is appended directly after the WHERE conditions, so it must continue
                ' them (e.g. " AND ...") or add a trailing clause.
                lstSql += Sql
            End If

            ' The semicolon is added after any suffix, so the suffix itself must not end the
            ' statement.
            lstSql += ";"

            Using dr = modCommon.MyReader(_conn, lstSql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetJiwonTables(tns() As String, Sym As String, Eym As String, Optional Sql As String = "") As List(Of TablesModel)
            Dim lstSql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA IN ('cs2002')
          AND ( LEFT(TABLE_NAME, 2) IN ({Join(tns, ", ")}) OR LEFT(TABLE_NAME, 3) IN ({Join(tns, ", ")}) )
          AND LENGTH(TABLE_NAME) IN ( 8, 9 ) "

            ' The range filter applies only when Sym is non-blank, and then Eym is used as given.
            ' A blank Eym then excludes every table, because no six-character suffix is <= ''.
            If Trim(Sym) <> "" Then
                lstSql += $" AND RIGHT(TABLE_NAME, 6) >= '{SqlEsc(Sym)}'
          AND RIGHT(TABLE_NAME, 6) <= '{SqlEsc(Eym)}' "
            End If

            If Trim(Sql) <> "" Then
                lstSql += Sql
            End If

            Using dr = modCommon.MyReader(_conn, lstSql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetSunapTables(tns() As String, Syy As String, Eyy As String, Optional Sql As String = "") As List(Of TablesModel)
            ' Names are a two-character prefix plus four characters (length 6) or a five-character
            ' prefix plus four (length 9). The optional range compares the last four characters
            ' with Syy..Eyy, both ends included.
            Dim lstSql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA IN ('cs2002')
          AND ( LEFT(TABLE_NAME, 2) IN ({Join(tns, ", ")}) OR LEFT(TABLE_NAME, 5) IN ({Join(tns, ", ")}) )
          AND LENGTH(TABLE_NAME) IN ( 6, 9 ) "

            If Trim(Syy) <> "" Then
                lstSql += $" AND RIGHT(TABLE_NAME, 4) >= '{SqlEsc(Syy)}'
          AND RIGHT(TABLE_NAME, 4) <= '{SqlEsc(Eyy)}' "
            End If

            If Trim(Sql) <> "" Then
                lstSql += Sql
            End If

            Using dr = modCommon.MyReader(_conn, lstSql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetTables(dbs() As String, tns() As String, Optional Sql As String = "") As List(Of TablesModel)
            ' Both lists must hold quoted literals; tables match by exact name in any listed
            ' schema.
            Dim lstSql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA IN ({Join(dbs, ", ")})
          AND TABLE_NAME IN ({Join(tns, ", ")}) "

            If Trim(Sql) <> "" Then
                lstSql += Sql
            End If

            lstSql += ";"

            Using dr = modCommon.MyReader(_conn, lstSql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function GetDataBaseTables(dbName As String, Optional Sql As String = "") As List(Of TablesModel)
            ' Returns every table in one schema; the suffix is appended without a closing
            ' semicolon.
            Dim lstSql = $"
        SELECT
          TABLE_SCHEMA, TABLE_NAME
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA = '{SqlEsc(dbName)}' "

            If Trim(Sql) <> "" Then
                lstSql += Sql
            End If

            Using dr = modCommon.MyReader(_conn, lstSql, "mysql")
                Dim lst As New List(Of TablesModel)
                While dr.Read()
                    lst.Add(New TablesModel(dr))
                End While
                Return lst
            End Using
        End Function

        Public Function isAutoIncrementField(dbName As String, tblName As String, fldName As String) As Boolean
            Dim Sql As String = $" SELECT EXTRA
        FROM INFORMATION_SCHEMA.COLUMNS
        WHERE TABLE_SCHEMA = '{SqlEsc(dbName)}'
        AND TABLE_NAME = '{SqlEsc(tblName)}'
        AND COLUMN_NAME = '{SqlEsc(fldName)}'; "

            Dim Dt As DataTable = modCommon.My_SELECT(_conn, Sql, "mysql")
            If Dt.Rows.Count < 1 Then
                Return False
            Else
                ' `& ""` turns a null EXTRA into an empty string. The match is exact after
                ' trimming and lower-casing, so EXTRA text with anything besides auto_increment
                ' returns False.
                Return LCase(Trim(Dt.Rows(0).Item("extra") & "")) = "auto_increment"
            End If

        End Function

        Public Function existTableIndex(dbName As String, tblName As String, indexName As String) As Boolean
            Dim Sql As String = $" SELECT 1 FROM INFORMATION_SCHEMA.STATISTICS 
        WHERE TABLE_SCHEMA = '{SqlEsc(dbName)}' 
        AND TABLE_NAME = '{SqlEsc(tblName)}' 
        AND INDEX_NAME = '{SqlEsc(indexName)}'; "

            ' STATISTICS has one row per indexed column, so only whether any row exists matters.
            Dim Dt As DataTable = modCommon.My_SELECT(_conn, Sql, "mysql")
            If Dt.Rows.Count < 1 Then
                Return False
            Else
                Return True
            End If

        End Function

        Public Function getTableLength(db As String, tn As String) As Long
            Dim Query = $"
        SELECT
          DATA_LENGTH
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA = '{SqlEsc(db)}'
          AND TABLE_NAME = '{SqlEsc(tn)}' "

            Query += ";"

            ' Reads DATA_LENGTH as a Long for the named table.
            Return modCommon.DpQuerySingle(Of Long)(_conn, Query, Nothing, "cs2002")
        End Function

        Public Function getCreatTableSql(db As String, tn As String) As String
            ' SHOW CREATE TABLE takes identifiers rather than string literals, so QuoteIdent is
            ' used here instead of SqlEsc.
            Dim Sql As String = $" SHOW CREATE TABLE {QuoteIdent(db)}.{QuoteIdent(tn)};"

            Dim Dt As DataTable = modCommon.My_SELECT(_conn, Sql, db)
            If Dt.Rows.Count < 1 Then
                Return ""
            Else
                ' The statement is read from the "Create Table" column; an empty string is
                ' returned when no row comes back.
                Return Trim(Dt.Rows(0).Item("Create Table") & "")
            End If

        End Function

        Public Function isAriaEngineTable(db As String, tn As String) As Boolean
            Dim Query = $"
        SELECT
          table_name
        FROM
	      information_schema.tables
        WHERE
	      TABLE_SCHEMA = '{SqlEsc(db)}'
          AND TABLE_NAME = '{SqlEsc(tn)}'
          AND ENGINE = 'aria' "

            ' Any returned row means the table exists with the aria engine.
            Query += ";"

            Dim Dt As DataTable = modCommon.My_SELECT(_conn, Query, "mysql")
            If Dt.Rows.Count < 1 Then
                Return False
            Else
                Return True
            End If

        End Function
    End Class
End Namespace
