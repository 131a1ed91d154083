Imports DevComponents.DotNetBar
Imports pelnodexModCommon.modCommon

Public Class frmAlertDialog
  Private mySet As My.MySettings

  ''' <summary>
  ''' If the setting is off, the form is placed so its bottom-right corner sits at the primary
  ''' screen's working-area width and height.
  ''' </summary>
  Sub New(ByVal Message As String)
    InitializeComponent()
    mySet = New My.MySettings()
    lblMessage.Text = Message
    If mySet.Alert_CenterScreen_Dialog Then
      StartPosition = FormStartPosition.CenterScreen
    Else
      Dim scr As Screen = Screen.PrimaryScreen
      Me.Location = New Point(scr.WorkingArea.Width - Width, scr.WorkingArea.Height - Height)
    End If
  End Sub

  Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
    Close()
  End Sub

  ''' <summary>
  ''' Any open frmMessage form is closed and disposed before clsBojo shows it again, using the same
  ''' centre-screen setting as this dialog.
  ''' </summary>
  Friend Sub MessageFormShow()
    Dim frm As Form = Application.OpenForms("frmMessage")
    If frm IsNot Nothing Then
      frm.Close()
      frm.Dispose()
    End If

    DllReflection("pelnodexBojo.dll", "clsBojo").ClickMessageShow(
      False, "",
      onCenterScreen:=mySet.Alert_CenterScreen_Dialog
    )
  End Sub

  Private Sub frmAlertDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ' Setting TopMost on and then off brings the form to the front once without keeping it above
    ' other windows.
    If Not TopMost Then
      TopMost = True
      TopMost = False
    End If
  End Sub

  ''' <summary>
  ''' Closing the alert by any means always reopens the message form.
  ''' </summary>
  Private Sub frmAlertDialog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    MessageFormShow()
  End Sub

End Class
