''' <summary>
''' Value-type record holding four Double fields, an Integer Dup and fourteen String fields such as
''' Post, Tel, Result, DocName and Username; as a Structure it is copied on assignment.
''' </summary>
Public Structure BReportData
    Public Auto As Double
    Public gdAuto As Double
    Public jrAuto As Double
    Public jyAuto As Double
    Public Num As String
    Public Dup As Integer
    Public YsCode As String
    Public Myung As String
    Public Suname As String
    Public Jumin As String
    Public Post As String
    Public Juso As String
    Public Tel As String
    Public Result As String
    Public BalhangYmd As String
    Public PandokJinchal As String
    Public Menheo As String
    Public DocName As String
    Public Username As String
End Structure
