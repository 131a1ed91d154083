<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlertCustom
    Inherits DevComponents.DotNetBar.Balloon

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents bar1 As DevComponents.DotNetBar.Bar
    Friend WithEvents MsgTimer1 As System.Windows.Forms.Timer
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ProgressBar As DevComponents.DotNetBar.ProgressBarItem
    Friend WithEvents btnUpdate As DevComponents.DotNetBar.ButtonX
    Friend WithEvents reflectionImage1 As DevComponents.DotNetBar.Controls.ReflectionImage
    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오. 
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.bar1 = New DevComponents.DotNetBar.Bar()
        Me.ProgressBar = New DevComponents.DotNetBar.ProgressBarItem()
        Me.MsgTimer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.reflectionImage1 = New DevComponents.DotNetBar.Controls.ReflectionImage()
        Me.btnUpdate = New DevComponents.DotNetBar.ButtonX()
        CType(Me.bar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'bar1
        '
        Me.bar1.BackColor = System.Drawing.Color.Transparent
        Me.bar1.BarType = DevComponents.DotNetBar.eBarType.StatusBar
        Me.bar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bar1.DockTabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Bottom
        Me.bar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.bar1.IsMaximized = False
        Me.bar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ProgressBar})
        Me.bar1.ItemSpacing = 5
        Me.bar1.Location = New System.Drawing.Point(1, 120)
        Me.bar1.Margin = New System.Windows.Forms.Padding(0)
        Me.bar1.Name = "bar1"
        Me.bar1.PaddingBottom = 0
        Me.bar1.PaddingLeft = 0
        Me.bar1.PaddingRight = 0
        Me.bar1.PaddingTop = 0
        Me.bar1.Size = New System.Drawing.Size(300, 17)
        Me.bar1.Stretch = True
        Me.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.bar1.TabIndex = 9
        Me.bar1.TabStop = False
        Me.bar1.WrapItemsDock = True
        '
        'ProgressBar
        '
        Me.ProgressBar.BackStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ProgressBar.ChunkGradientAngle = 0.0!
        Me.ProgressBar.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.RecentlyUsed = False
        Me.ProgressBar.Width = 300
        '
        'MsgTimer1
        '
        '
        'LabelX1
        '
        Me.LabelX1.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX1.Font = New System.Drawing.Font("맑은 고딕", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX1.Location = New System.Drawing.Point(66, 4)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(159, 32)
        Me.LabelX1.TabIndex = 10
        Me.LabelX1.Text = "LabelX1"
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        Me.LabelX2.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX2.Font = New System.Drawing.Font("맑은 고딕", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX2.Location = New System.Drawing.Point(69, 38)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(22, 18)
        Me.LabelX2.TabIndex = 11
        Me.LabelX2.Text = "<font color=""#255663""><b>test</b></font>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.LabelX2.WordWrap = True
        '
        'reflectionImage1
        '
        Me.reflectionImage1.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.reflectionImage1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.reflectionImage1.Image = My.Resources.Resources.병원공지사항등록
        Me.reflectionImage1.Location = New System.Drawing.Point(-24, -13)
        Me.reflectionImage1.Margin = New System.Windows.Forms.Padding(1)
        Me.reflectionImage1.Name = "reflectionImage1"
        Me.reflectionImage1.Size = New System.Drawing.Size(89, 104)
        Me.reflectionImage1.TabIndex = 8
        '
        'btnUpdate
        '
        Me.btnUpdate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnUpdate.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnUpdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnUpdate.Location = New System.Drawing.Point(1, 101)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(300, 19)
        Me.btnUpdate.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnUpdate.TabIndex = 12
        Me.btnUpdate.Text = "업데이트 시작"
        '
        'AlertCustom
        '
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(201, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.BorderColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.CaptionFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClientSize = New System.Drawing.Size(302, 138)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.bar1)
        Me.Controls.Add(Me.LabelX2)
        Me.Controls.Add(Me.LabelX1)
        Me.Controls.Add(Me.reflectionImage1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(76, Byte), Integer), CType(CType(76, Byte), Integer), CType(CType(76, Byte), Integer))
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "AlertCustom"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.Style = DevComponents.DotNetBar.eBallonStyle.Office2007Alert
        CType(Me.bar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
