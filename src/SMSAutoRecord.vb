''' <summary>
''' Value-type record with a Double Auto, Long termDay and termHour, and String fields including
''' Msg, sender, sendTel, sendTime and Etc1 to Etc5; sendTime is held as text.
''' </summary>
Public Structure SMSAutoRecord
    Public Auto As Double
    Public Saup As String
    Public Jogun As String
    Public Jogun1 As String
    Public aType As String
    Public termDay As Long
    Public termHour As Long
    Public sendTime As String
    Public aName As String
    Public Msg As String
    Public sender As String
    Public sendTel As String
    Public Hanbang As String
    Public Etc1 As String
    Public Etc2 As String
    Public Etc3 As String
    Public Etc4 As String
    Public Etc5 As String
End Structure
