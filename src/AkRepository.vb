' Fetches the first ak row matching the access number and wraps it in an AkModel, or returns
' Nothing when no row matches.
Imports pelnodexModCommon
Imports MySql.Data.MySqlClient

Public Class AkRepository

    Public Shared Function GetModel(accessNumber As String) As AkModel
        ' Nothing becomes an empty string, and escaping keeps quotes inside the SQL literal.
        Dim safeAccessNumber = MySqlHelper.EscapeString(If(accessNumber, ""))
        Dim sSql = $"
SELECT * FROM ak
WHERE ak_accessnumber = '{safeAccessNumber}'"

        Using reader = modCommon.MyReader(myCon, sSql, modCommon.WSREC.DBDir)
            If reader.Read Then
                Return New AkModel(reader)
            Else
                Return Nothing
            End If
        End Using
    End Function

End Class
