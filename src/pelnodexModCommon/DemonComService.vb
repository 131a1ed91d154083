Imports pelnodexModCommon

Namespace pelnodexDemonCom.Controllers

    ''' <summary>
    ''' Whether this computer runs a job: the baselist row (bl_gubun = name, bl_code = group) names
    ''' it in bl_myung, case ignored. With seconds given, the answer is kept that long.
    ''' </summary>
    Public Class DemonComService
        Private ReadOnly _name As String
        Private ReadOnly _group As String
        Private ReadOnly _seconds As Integer
        Private _answer As Boolean
        Private _readAt As Date = Date.MinValue

        Public Sub New(name As String, group As String, Optional seconds As Integer = 0)
            _name = name
            _group = group
            _seconds = seconds
        End Sub

        Public ReadOnly Property IsDemonCom As Boolean
            Get
                If _seconds > 0 AndAlso Now < _readAt.AddSeconds(_seconds) Then Return _answer

                Dim comName As String = modCommon.COMNAME & ""
                If comName = "" Then comName = Environment.MachineName
                _answer = String.Equals(Trim(modBaseList.ReadValue(_name, _group) & ""), comName, StringComparison.OrdinalIgnoreCase)
                _readAt = Now
                Return _answer
            End Get
        End Property
    End Class

End Namespace
