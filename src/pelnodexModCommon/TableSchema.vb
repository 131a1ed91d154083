Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace pelnodexModCommon

    ''' <summary>
    ''' The table definitions of the embedded schema (Schema/cs2002.sql): one "CREATE TABLE IF NOT EXISTS `name` (...)"
    ''' per table, each ending with ";" at a line end. Dated tables (ch yyyyMM, jr yyyyMM, …) stand under their prefix.
    ''' </summary>
    Friend NotInheritable Class TableSchema

        Private Shared ReadOnly Header As New Regex("CREATE\s+TABLE\s+(IF\s+NOT\s+EXISTS\s+)?`?(\w+)`?", RegexOptions.IgnoreCase)
        Private Shared _defs As Dictionary(Of String, String)

        Private Shared Function Defs() As Dictionary(Of String, String)
            If _defs IsNot Nothing Then Return _defs
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using s = GetType(TableSchema).Assembly.GetManifestResourceStream("Schema.cs2002.sql")
                If s IsNot Nothing Then
                    Using rd As New StreamReader(s, Encoding.UTF8)
                        Dim stmt As New StringBuilder
                        Dim line = rd.ReadLine()
                        While line IsNot Nothing
                            If Not line.TrimStart().StartsWith("--") Then
                                stmt.AppendLine(line)
                                If line.TrimEnd().EndsWith(";") Then
                                    Dim m = Header.Match(stmt.ToString())
                                    If m.Success Then d(m.Groups(2).Value) = stmt.ToString().Trim().TrimEnd(";"c)
                                    stmt.Clear()
                                End If
                            End If
                            line = rd.ReadLine()
                        End While
                    End Using
                End If
            End Using
            _defs = d
            Return d
        End Function

        ''' <summary>The definition of a table: by its name, else by the name without its trailing digits (and, for the
        ''' "h" kinds, without the leading "h"); Nothing if none.</summary>
        Public Shared Function Find(tableName As String, tableType As String) As String
            Dim d = Defs()
            Dim ddl As String = Nothing
            Dim stem = tableName.TrimEnd("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c)
            If d.TryGetValue(tableName, ddl) OrElse d.TryGetValue(stem, ddl) Then Return ddl
            If (tableType & "").StartsWith("h") AndAlso stem.StartsWith("h") AndAlso d.TryGetValue(stem.Substring(1), ddl) Then Return ddl
            Return Nothing
        End Function

        ''' <summary>The definition with the real table name, in dbName ("" = the connection's database).</summary>
        Public Shared Function CreateStatement(ddl As String, dbName As String, tableName As String) As String
            Dim target = If(dbName = "", "", "`" & dbName & "`.") & "`" & tableName & "`"
            Return Header.Replace(ddl, "CREATE TABLE IF NOT EXISTS " & target, 1)
        End Function

        ''' <summary>The columns of a definition in order: name and its definition text (keys and indexes left out).</summary>
        Public Shared Function Columns(ddl As String) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Dim items As New List(Of String)
            Dim depth = 0
            Dim quote As Char = Nothing
            Dim item As New StringBuilder
            For i = ddl.IndexOf("("c) To ddl.Length - 1
                Dim c = ddl(i)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c OrElse c = "`"c Then
                    quote = c
                ElseIf c = "("c Then
                    depth += 1
                    If depth = 1 Then Continue For
                ElseIf c = ")"c Then
                    depth -= 1
                    If depth = 0 Then items.Add(item.ToString()) : Exit For
                ElseIf c = ","c AndAlso depth = 1 Then
                    items.Add(item.ToString()) : item.Clear() : Continue For
                End If
                item.Append(c)
            Next
            For Each it In items
                Dim t = it.Trim()
                If t = "" Then Continue For
                Dim name As String
                If t.StartsWith("`") Then
                    name = t.Substring(1, t.IndexOf("`"c, 1) - 1)
                Else
                    name = t.Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, 2)(0)
                    If {"PRIMARY", "KEY", "UNIQUE", "INDEX", "CONSTRAINT", "FULLTEXT", "SPATIAL", "FOREIGN", "CHECK", "PERIOD"}.Contains(name.ToUpper()) Then Continue For
                End If
                result.Add(New KeyValuePair(Of String, String)(name, t))
            Next
            Return result
        End Function

    End Class

End Namespace
