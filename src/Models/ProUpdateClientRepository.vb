Imports pelnodexModels.Cs2002
Imports pelnodexModels.ClassEx
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon

Namespace Models
Public Class ProUpdateClientRepository
    ''' <summary>
    ''' Yields one entry per computer name that appears in both tables, carrying that computer's
    ''' largest puc_version. Update rows whose name has no matching computer row are dropped by the
    ''' INNER JOIN.
    ''' </summary>
    Friend Shared Function GetComputerMaxVersionInfos() As IEnumerable(Of ComputerInfo)
        Dim Infos As New List(Of ComputerInfo)

        Dim sql As String = "
SELECT puc_computername, MAX(puc_version) max_version FROM proupdateclient
INNER JOIN computer
ON puc_computername = computer_name
GROUP BY puc_computername"

        Using rd = MyReader(myCon, sql, WSREC.DBDir)
            Do While rd.Read
                Infos.Add(New ComputerInfo(rd))
            Loop
        End Using

        Return Infos
    End Function

    ''' <summary>
    ''' Picks the single highest version below 'V29000000' for the computer, or returns Nothing if
    ''' the query throws.
    ''' </summary>
    Friend Shared Function GetProUpdateClient(Computer As String) As ProUpdateClient
        Dim sql As String = "
      SELECT * FROM proupdateclient
      WHERE puc_computername = @Computer
      AND puc_version < 'V29000000'
      ORDER BY puc_version DESC 
      LIMIT 1"

        Try
            ' The anonymous object's Computer property binds to @Computer.
            Return DpQueryFirst(Of ProUpdateClient)(myCon, sql, New With {.Computer = Computer}, "cs2002")
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
End Namespace
