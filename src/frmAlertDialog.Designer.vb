<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlertDialog
    Inherits DevComponents.DotNetBar.OfficeForm

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlertDialog))
    Me.btnOk = New DevComponents.DotNetBar.ButtonX()
    Me.lblMessage = New DevComponents.DotNetBar.LabelX()
    Me.SuspendLayout()
    '
    'btnOk
    '
    Me.btnOk.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnOk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOk.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
    Me.btnOk.Location = New System.Drawing.Point(12, 116)
    Me.btnOk.Name = "btnOk"
    Me.btnOk.Shape = New DevComponents.DotNetBar.RoundRectangleShapeDescriptor()
    Me.btnOk.Size = New System.Drawing.Size(307, 27)
    Me.btnOk.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
    Me.btnOk.TabIndex = 1
    Me.btnOk.Text = "확인"
    '
    'lblMessage
    '
    Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblMessage.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.lblMessage.BackgroundStyle.BorderBottomWidth = 1
    Me.lblMessage.BackgroundStyle.BorderColor = System.Drawing.SystemColors.Highlight
    Me.lblMessage.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.lblMessage.BackgroundStyle.BorderLeftWidth = 1
    Me.lblMessage.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.lblMessage.BackgroundStyle.BorderRightWidth = 1
    Me.lblMessage.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.lblMessage.BackgroundStyle.BorderTopWidth = 1
    Me.lblMessage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.lblMessage.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
    Me.lblMessage.Location = New System.Drawing.Point(12, 12)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(307, 99)
    Me.lblMessage.TabIndex = 0
    Me.lblMessage.Text = "OOO님 컴퓨터로 메세지가 도착하였습니다."
    Me.lblMessage.TextAlignment = System.Drawing.StringAlignment.Center
    Me.lblMessage.WordWrap = True
    '
    'frmAlertDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.White
    Me.ClientSize = New System.Drawing.Size(331, 151)
    Me.Controls.Add(Me.btnOk)
    Me.Controls.Add(Me.lblMessage)
    Me.DoubleBuffered = True
    Me.EnableGlass = False
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmAlertDialog"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "예 시 상 사 (주)"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents btnOk As DevComponents.DotNetBar.ButtonX
  Friend WithEvents lblMessage As DevComponents.DotNetBar.LabelX

End Class
