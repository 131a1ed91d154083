' Reads and marks PACS worklist rows in one of two tables, chosen by the code given to the
' constructor: J uses mwl and G uses zettapacs. GetCompleteList returns rows whose flag column is
' set (SPECIAL_NEEDS Y, or EXTENSION1 C) as PacsModel objects. SetComplete sets that flag to U for
' one key, so the row no longer matches the next read. Any other code yields an empty list and no
' update.
Imports pelnodexModels
Imports pelnodexModCommon.modCommon

''' <summary>
''' 펙스 작업 전용
''' </summary>
Public Class PacsData
    Private ReadOnly pacsGubun As String

    Public Sub New(pacsGubun As String)
        Me.pacsGubun = pacsGubun
    End Sub

    ''' <summary>
    ''' 업데이트 해야하는 데이터 읽어오기
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCompleteList() As List(Of PacsModel)
        Dim resultList As New List(Of PacsModel)
        Dim sql As String

        Select Case pacsGubun
            Case "J"
                sql = "
SELECT MWL_KEY, ACCESSION_NO FROM mwl
WHERE SCHEDULED_PROC_STATUS <> '0'
AND SPECIAL_NEEDS = 'Y' "
            Case "G"
                sql = "
SELECT ORDER_KEY, ACCESSION_NUM FROM zettapacs
WHERE ORDER_STATUS <> 'CA'
AND EXTENSION1 = 'C' "
            Case Else
                Return resultList
        End Select

        Dim dt As DataTable = My_SELECT(myCon, sql, WSREC.DBDir)

        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                ' Each returned row becomes a PacsModel tagged with the same code, which the model
                ' receives along with the row.
                resultList.Add(New PacsModel(pacsGubun, dr))
            Next
        End If

        dt.Dispose()

        Return resultList
    End Function

    Public Sub SetComplete(key As String)
        Dim sql As String
        ' Escaping the key, with Nothing treated as empty, stops quotes in it from ending the
        ' quoted literal in the UPDATE text.
        Dim safeKey As String = MySql.Data.MySqlClient.MySqlHelper.EscapeString(If(key, ""))

        Select Case pacsGubun
            Case "J"
                sql = String.Format("
UPDATE mwl SET
  SPECIAL_NEEDS = 'U'
WHERE MWL_KEY = '{0}'", safeKey)
            Case "G"
                sql = String.Format("
UPDATE zettapacs SET
  EXTENSION1 = 'U'
WHERE ORDER_KEY = '{0}'", safeKey)
            Case Else
                Return
        End Select
        My_EXECUTE(myCon, sql, WSREC.DBDir)
    End Sub
End Class
