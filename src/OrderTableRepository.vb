' Loads every order_table row with status AP as an OrderTableModel, and UpdateToRead sets one
' row's status to FN by id, so GetUnreadModels stops returning that row.
Imports pelnodexModCommon

Public Class OrderTableRepository

    Public Shared Function GetUnreadModels() As List(Of OrderTableModel)
        Dim sSql As String

        sSql = "
SELECT * FROM order_table  
WHERE Status = 'AP' "

        ' When no row has status AP, an empty list is returned, not Nothing.
        Using reader = modCommon.MyReader(myCon, sSql, modCommon.WSREC.DBDir)
            Dim models As New List(Of OrderTableModel)

            While reader.Read
                models.Add(New OrderTableModel(reader))
            End While

            Return models
        End Using

    End Function

    Friend Shared Sub UpdateToRead(id As Long)
        Dim sSql As String

        sSql = $"
UPDATE order_table SET
  status = 'FN'
WHERE id = {id}"

        Call modCommon.My_EXECUTE(myCon, sSql, modCommon.WSREC.DBDir)
    End Sub
End Class
