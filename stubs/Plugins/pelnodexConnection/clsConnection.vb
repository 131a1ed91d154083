' Stands in for the maker's pelnodexConnection.dll: opens the local clinic database (MariaDB, port from SuClient.ini
' [0002] 03, else 3306; the connection options of modCommon), creates missing tables through modCommon.TableCreate and
' tries an MSSQL connection. clsConnection must stay the assembly's only (first) exported type: modMe.TableExist creates it
' from GetExportedTypes()(0).
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

Public Class clsConnection
    Public Property Con As MySqlConnection

    Public Sub Connection(dbPwd As String, dbIp As String, dbId As String, arg4 As String, arg5 As String, arg6 As Integer,
                          dbDir As String, arg8 As String, arg9 As String, appPath As String)
        LogCall("clsConnection.Connection", "***", dbIp, dbId, arg4, arg5, arg6, dbDir, arg8, arg9, appPath)
        Dim port = modCommon.IniFile_Read(Path.Combine(appPath, "SuClient.ini"), "0002", "03")
        Dim b As New MySqlConnectionStringBuilder With {.Server = dbIp, .Port = If(IsNumeric(port), CUInt(port), 3306UI),
            .UserID = dbId, .Password = dbPwd, .Database = dbDir, .CharacterSet = "utf8mb4", .AllowUserVariables = True, .ConvertZeroDateTime = True}
        b("SslMode") = "None"
        Con = New MySqlConnection(b.ConnectionString)
        Try
            Con.Open()
        Catch ex As Exception
            modCommon.ErrLog2("clsConnection.Connection: " & ex.Message, False)
        End Try
    End Sub

    Public Sub TableCreate(wsrec As Object, tCon As MySqlConnection, dbName As String, tbName As String, dbDir As String)
        LogCall("clsConnection.TableCreate", wsrec, tCon, dbName, tbName, dbDir)
        modCommon.TableCreate(tCon, dbDir, dbName, tbName)
    End Sub

    Public Function MSSQLConnection(ByRef tCon As SqlConnection, msIP As String, msDb As String, msID As String, msPass As String) As Boolean
        LogCall("clsConnection.MSSQLConnection", msIP, msDb, msID, "***")
        tCon = New SqlConnection("Data Source=" & msIP & ";Initial Catalog=" & msDb & ";User ID=" & msID & ";Password=" & msPass & ";Connect Timeout=5")
        Try
            tCon.Open()
            Return True
        Catch ex As Exception
            ' The caller (modMe.msConLoad) reads a connection left as Nothing as the failure.
            tCon = Nothing
            Return False
        End Try
    End Function
End Class
