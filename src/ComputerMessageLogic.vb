' Shows a single alert when an unread message for this computer exists. It is skipped while
' frmMessage or frmAlertDialog is open, or when ComputerRepository.NotMessagesComputer returns
' True.
Imports System.Windows.Forms
Imports pelnodexModCommon
Imports pelnodexModCommon.Data
Imports galvaVo.Models

Public Class ComputerMessageLogic

#Region " 컴퓨터 간 메세지 전달 "
    Private Sub AlertDialogShow(Message As String)

        Dim setting As New My.MySettings

        Dim FormAlertDialog = New frmAlertDialog(Message)
        FormAlertDialog.TopMost = setting.Alert_TopMost
        FormAlertDialog.Show()

        If setting.Alert_Sound Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If

    End Sub

    Private ReadOnly Property IsAlertShown As Boolean
        Get
            If Application.OpenForms("frmMessage") IsNot Nothing Then
                Return True
            ElseIf Application.OpenForms("frmAlertDialog") IsNot Nothing Then
                Return True
            ElseIf ComputerRepository.NotMessagesComputer() Then
                Return True
            End If
            Return False
        End Get
    End Property

    Sub ShowAlerts()

        If IsAlertShown Then
            Return
        End If

        Dim senderText As String = MeRepository.MeMessageExistsStr()
        If senderText <> "" Then
            ' The sender text ends with a line break, so the computer name starts a new line; an
            ' empty text means no message.
            AlertDialogShow(senderText & COMNAME & " 컴퓨터로 메세지가 도착하였습니다.")

        End If

    End Sub

#End Region

End Class
