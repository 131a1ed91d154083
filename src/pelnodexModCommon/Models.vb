Imports ConvenientLib.Common.Sqls

Namespace pelnodexModCommon

    ''' <summary>One ak row (SELECT * FROM ak), filled by column name after the ak_ prefix.</summary>
    Public Class AkModel
        Public Property Auto As Double
        Public Property Saup As String = ""
        Public Property Weibgu As String = ""
        Public Property Chart As String = ""
        Public Property Yuhyung As String = ""
        Public Property Jinchal As String = ""
        Public Property Ymd As String = ""
        Public Property AccessNumber As String = ""
        Public Property Linknumber As String = ""
        Public Property Dup As Integer
        Public Property Jrauto As Double
        Public Property Jyauto As Double

        ''' <summary>
        ''' Each column is matched to a property by its full name, then by the part after its first
        ''' underscore, with case ignored; for example ak_jinchal falls back to Jinchal. Columns
        ''' with no matching property and DBNull values leave the defaults set above.
        ''' </summary>
        Public Sub New(reader As IDataReader)
            DataReaderEx.SetProperties(Me, reader)
        End Sub
    End Class

    ''' <summary>One addorder row (ad_auto → auto, ad_index → index, …).</summary>
    Public Class AddOrderModel
        ''' <summary>
        ''' AddOrderModel has no constructor of its own; Query fills it through New T, so the same
        ''' prefix rule applies (ad_suname → suname).
        ''' </summary>
        Public Property auto As Integer
        Public Property index As String = ""
        Public Property chart As String = ""
        Public Property suname As String = ""
        Public Property jinchal As String = ""
        Public Property message As String = ""
        Public Property etc1 As String = ""
    End Class

    ''' <summary>One me row (me_ymd → ymd, …).</summary>
    Public Class MeModel
        Public Property ymd As String = ""
        Public Property songsin As String = ""
        Public Property time As String = ""
    End Class

    ''' <summary>One order_table row (id, accession_number, report, approve_date, approve_time).</summary>
    Public Class OrderTableModel
        Public Property Id As Long
        Public Property AccessionNumber As String
        Public Property Report As String
        Public Property ApproveDate As String
        Public Property ApproveTime As String

        ''' <summary>
        ''' Unlike AkModel, this reads five fixed column names, and each one must be in the result
        ''' set. The four String columns go through &amp; "", so a DBNull among them becomes "".
        ''' </summary>
        Public Sub New(reader As IDataReader)
            Id = CLng(reader("id"))
            AccessionNumber = reader("accession_number") & ""
            Report = reader("report") & ""
            ApproveDate = reader("approve_date") & ""
            ApproveTime = reader("approve_time") & ""
        End Sub
    End Class

End Namespace

Namespace pelnodexModCommon.Data

    ''' <summary>
    ''' Query must be given a model type with a parameterless constructor (As New), which rules out
    ''' AkModel and OrderTableModel.
    ''' </summary>
    Friend Module DataQuery
        ''' <summary>SELECT {fields} FROM {table} WHERE 1=1 {whereTail} on myCon, one model per row.</summary>
        Friend Function Query(Of T As New)(table As String, fields As String, whereTail As String) As List(Of T)
            Dim list As New List(Of T)
            ' whereTail is appended verbatim after "WHERE 1=1", so it must begin with AND, ORDER
            ' BY or similar, or be ""; for example "AND ad_chart = '7'" gives "SELECT * FROM
            ' addorder WHERE 1=1 AND ad_chart = '7'".
            Dim sql = $"SELECT {fields} FROM {table} WHERE 1=1 {whereTail}"
            Using reader = modCommon.MyReader(modCommon.myCon, sql, modCommon.WSREC.DBDir)
                While reader.Read()
                    ' A fresh model per row keeps one row's values from leaking into the next,
                    ' since SetProperties only overwrites the columns it finds.
                    Dim model As New T
                    DataReaderEx.SetProperties(model, reader)
                    list.Add(model)
                End While
            End Using
            Return list
        End Function
    End Module

    Public Class AddOrderData
        Public Shared Function GetList(fields As String, whereTail As String) As List(Of AddOrderModel)
            Return Query(Of AddOrderModel)("addorder", fields, whereTail)
        End Function

        ''' <summary>The first row, or an empty model when there is none.</summary>
        Public Shared Function GetModel(fields As String, whereTail As String) As AddOrderModel
            ' When no row matches, the empty model has auto = 0 and "" strings, so callers get a
            ' model rather than Nothing.
            Return If(GetList(fields, whereTail).FirstOrDefault(), New AddOrderModel)
        End Function
    End Class

    Public Class MeData
        Public Shared Function GetList(fields As String, whereTail As String) As List(Of MeModel)
            Return Query(Of MeModel)("me", fields, whereTail)
        End Function

        ''' <summary>The first row, or an empty model when there is none.</summary>
        Public Shared Function GetModel(fields As String, whereTail As String) As MeModel
            Return If(GetList(fields, whereTail).FirstOrDefault(), New MeModel)
        End Function
    End Class

End Namespace
