''' <summary>
''' Two value types for matching records: AccessKey copies fields from an AkModel under its own
''' names and compares on six of them, while PacsModel reads a key and accession number from a
''' DataRow whose column names depend on a one-letter source code.
''' </summary>
Public Structure AccessKey
    Public Auto As Double
    Public jrAuto As Double
    Public jyAuto As Double
    Public AccessNumber As String
    Public Saup As String
    Public Category As String
    Public Chart As String
    Public ExamType As String
    Public Jinchal As String
    Public StudyDate As String
    Public DupCount As Integer
    Public LinkNo As String
    Public ExtraInfo1 As String
    Public ExtraInfo2 As String
    Public ExtraInfo3 As String
    Public ExtraInfo4 As String
    Public ExtraInfo5 As String

    Sub New(ak As pelnodexModCommon.AkModel)
        Me.Saup = ak.Saup
        Me.Category = ak.Weibgu
        Me.Chart = ak.Chart
        Me.ExamType = ak.Yuhyung
        Me.Jinchal = ak.Jinchal
        Me.StudyDate = ak.Ymd
        Me.DupCount = ak.Dup
        Me.jrAuto = ak.Jrauto
        Me.jyAuto = ak.Jyauto
        Me.LinkNo = ak.Linknumber
        Me.AccessNumber = ak.AccessNumber
    End Sub

    ''' <summary>
    ''' Only six fields decide equality, so keys differing just in DupCount, LinkNo, AccessNumber or
    ''' the Auto values still match; with VB string =, Nothing equals an empty string.
    ''' </summary>
    Public Function EqualsKey(akR As AccessKey) As Boolean
        If Me.Saup = akR.Saup AndAlso
            Me.Category = akR.Category AndAlso
            Me.Chart = akR.Chart AndAlso
            Me.ExamType = akR.ExamType AndAlso
            Me.StudyDate = akR.StudyDate AndAlso
            Me.Jinchal = akR.Jinchal Then
            Return True
        End If
        Return False
    End Function
End Structure

Public Structure PacsModel
    Public key As String
    Public accessionNo As String

    Public Sub New(pacsGubun As String, dR As DataRow)
        ' Any code other than "J" or "G" leaves both fields Nothing.
        Select Case pacsGubun
            Case "J"
                Me.key = dR("MWL_KEY")
                ' Appending "" turns a DBNull column into an empty string before Trim runs.
                Me.accessionNo = Trim(dR("ACCESSION_NO") & "")
            Case "G"
                Me.key = dR("ORDER_KEY")
                Me.accessionNo = Trim(dR("ACCESSION_NUM") & "")
        End Select
    End Sub
End Structure
