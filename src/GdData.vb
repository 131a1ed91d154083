''' <summary>
''' Value-type record of two Double fields and nineteen String fields, including Chart, Tel,
''' BirthDay, Sex, Post and Juso; BirthDay is kept as text, so nothing here parses it.
''' </summary>
Public Structure GdData
    Public Auto As Double
    Public jrAuto As Double
    Public Saup As String
    Public Weibgu As String
    Public Chart As String
    Public Yuhyung As String
    Public Jinchal As String
    Public Ymd As String
    Public Gubun As String
    Public SebuGubun As String
    Public GumYmd As String
    Public Chamgo As String
    Public Suname As String
    Public Jumin As String
    Public Tel As String
    Public BsCode As String
    Public BirthDay As String
    Public Sex As String
    Public Nai As String
    Public Post As String
    Public Juso As String
End Structure
