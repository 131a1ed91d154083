<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSetting
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.chkTopMost = New System.Windows.Forms.CheckBox()
        Me.chkSound = New System.Windows.Forms.CheckBox()
        Me.chkCenterScreen = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'chkTopMost
        '
        Me.chkTopMost.AutoSize = True
        Me.chkTopMost.Location = New System.Drawing.Point(20, 20)
        Me.chkTopMost.Name = "chkTopMost"
        Me.chkTopMost.TabIndex = 0
        Me.chkTopMost.Text = "알림창 항상 위"
        '
        'chkSound
        '
        Me.chkSound.AutoSize = True
        Me.chkSound.Location = New System.Drawing.Point(20, 50)
        Me.chkSound.Name = "chkSound"
        Me.chkSound.TabIndex = 1
        Me.chkSound.Text = "알림 소리"
        '
        'chkCenterScreen
        '
        Me.chkCenterScreen.AutoSize = True
        Me.chkCenterScreen.Location = New System.Drawing.Point(20, 80)
        Me.chkCenterScreen.Name = "chkCenterScreen"
        Me.chkCenterScreen.TabIndex = 2
        Me.chkCenterScreen.Text = "메세지 알림창 화면 가운데"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(110, 120)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 28)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "저장"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(190, 120)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 28)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "닫기"
        '
        'frmSetting
        '
        Me.ClientSize = New System.Drawing.Size(280, 165)
        Me.Controls.Add(Me.chkTopMost)
        Me.Controls.Add(Me.chkSound)
        Me.Controls.Add(Me.chkCenterScreen)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "설정"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents chkTopMost As System.Windows.Forms.CheckBox
    Friend WithEvents chkSound As System.Windows.Forms.CheckBox
    Friend WithEvents chkCenterScreen As System.Windows.Forms.CheckBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
