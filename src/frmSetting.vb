''' <summary>
''' The settings window of the tray menu 설정: the alert options that frmAlertDialog and the added-order alerts read.
''' </summary>
Public Class frmSetting

    Private Sub frmSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim setting As New My.MySettings

        chkTopMost.Checked = setting.Alert_TopMost
        chkSound.Checked = setting.Alert_Sound
        chkCenterScreen.Checked = setting.Alert_CenterScreen_Dialog
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim setting As New My.MySettings

        setting.Alert_TopMost = chkTopMost.Checked
        setting.Alert_Sound = chkSound.Checked
        setting.Alert_CenterScreen_Dialog = chkCenterScreen.Checked
        setting.Save()
        Close()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
