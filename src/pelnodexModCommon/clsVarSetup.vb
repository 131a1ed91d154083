Namespace pelnodexVarSetup

    Public Class clsVarSetup

        ''' <summary>
        ''' One existing table that modCommon.TableCreate(con, records) brings to its kind's definition.
        ''' TableType is "support", "hsupport", "jinryo" or "hjinryo".
        ''' </summary>
        Public Class CreateTableRecord
            Public Property TableSchema As String
            Public Property TableName As String
            Public Property TableType As String

            Public Sub New(tableSchema As String, tableName As String, tableType As String)
                Me.TableSchema = tableSchema
                Me.TableName = tableName
                Me.TableType = tableType
            End Sub
        End Class

    End Class

End Namespace
