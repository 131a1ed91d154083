<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComputer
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
        Me.components = New System.ComponentModel.Container()
        Dim EnhancedFocusIndicatorRenderer1 As FarPoint.Win.Spread.EnhancedFocusIndicatorRenderer = New FarPoint.Win.Spread.EnhancedFocusIndicatorRenderer()
        Dim EnhancedScrollBarRenderer1 As FarPoint.Win.Spread.EnhancedScrollBarRenderer = New FarPoint.Win.Spread.EnhancedScrollBarRenderer()
        Dim EnhancedRowHeaderRenderer1 As FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComputer))
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX8 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX9 = New DevComponents.DotNetBar.LabelX()
        Me.lblWindowsVersion = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblFrameWork = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.txtName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.TxtUName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.txtIP = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.txtMacAddress = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblLastTime = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.cmbSub1 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.cmbSub2 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.cmbSub3 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.CmbBu = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.Spr = New FarPoint.Win.Spread.FpSpread()
        Me.Spr_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbl = New DevComponents.DotNetBar.LabelX()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnExit = New DevComponents.DotNetBar.ButtonX()
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX()
        Me.btnDelete = New DevComponents.DotNetBar.ButtonX()
        Me.btnSave = New DevComponents.DotNetBar.ButtonX()
        Me.chkIsMessages = New DevComponents.DotNetBar.Controls.CheckBoxX()
        CType(Me.Spr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Spr_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelX3
        '
        Me.LabelX3.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX3.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX3.Location = New System.Drawing.Point(9, 5)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(105, 19)
        Me.LabelX3.Symbol = ChrW(&HF0DA)
        Me.LabelX3.SymbolSize = 10.0!
        Me.LabelX3.TabIndex = 33
        Me.LabelX3.Text = "컴퓨터 이름"
        Me.LabelX3.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX1
        '
        Me.LabelX1.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX1.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX1.Location = New System.Drawing.Point(9, 30)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(105, 19)
        Me.LabelX1.Symbol = ChrW(&HF0DA)
        Me.LabelX1.SymbolSize = 10.0!
        Me.LabelX1.TabIndex = 34
        Me.LabelX1.Text = "사용자 이름"
        Me.LabelX1.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX2
        '
        Me.LabelX2.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX2.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX2.Location = New System.Drawing.Point(9, 54)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(105, 19)
        Me.LabelX2.Symbol = ChrW(&HF0DA)
        Me.LabelX2.SymbolSize = 10.0!
        Me.LabelX2.TabIndex = 35
        Me.LabelX2.Text = "부     서"
        Me.LabelX2.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX4
        '
        Me.LabelX4.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX4.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX4.Location = New System.Drawing.Point(9, 78)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(105, 19)
        Me.LabelX4.Symbol = ChrW(&HF0DA)
        Me.LabelX4.SymbolSize = 10.0!
        Me.LabelX4.TabIndex = 36
        Me.LabelX4.Text = "컴퓨터 IP"
        Me.LabelX4.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX5
        '
        Me.LabelX5.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX5.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX5.Location = New System.Drawing.Point(9, 103)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(105, 19)
        Me.LabelX5.Symbol = ChrW(&HF0DA)
        Me.LabelX5.SymbolSize = 10.0!
        Me.LabelX5.TabIndex = 37
        Me.LabelX5.Text = "Mac Address"
        Me.LabelX5.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX6
        '
        Me.LabelX6.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX6.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX6.Location = New System.Drawing.Point(9, 128)
        Me.LabelX6.Name = "LabelX6"
        Me.LabelX6.Size = New System.Drawing.Size(105, 19)
        Me.LabelX6.Symbol = ChrW(&HF0DA)
        Me.LabelX6.SymbolSize = 10.0!
        Me.LabelX6.TabIndex = 38
        Me.LabelX6.Text = "최종접속일시"
        Me.LabelX6.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX7
        '
        Me.LabelX7.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX7.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX7.Location = New System.Drawing.Point(264, 54)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(108, 19)
        Me.LabelX7.Symbol = ChrW(&HF0DA)
        Me.LabelX7.SymbolSize = 10.0!
        Me.LabelX7.TabIndex = 39
        Me.LabelX7.Text = "세 부 부 서"
        Me.LabelX7.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX8
        '
        Me.LabelX8.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX8.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX8.Location = New System.Drawing.Point(264, 78)
        Me.LabelX8.Name = "LabelX8"
        Me.LabelX8.Size = New System.Drawing.Size(108, 19)
        Me.LabelX8.Symbol = ChrW(&HF0DA)
        Me.LabelX8.SymbolSize = 10.0!
        Me.LabelX8.TabIndex = 40
        Me.LabelX8.Text = "Windows 버전"
        Me.LabelX8.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX9
        '
        Me.LabelX9.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.LabelX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX9.Font = New System.Drawing.Font("돋움", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelX9.Location = New System.Drawing.Point(264, 103)
        Me.LabelX9.Name = "LabelX9"
        Me.LabelX9.Size = New System.Drawing.Size(108, 19)
        Me.LabelX9.Symbol = ChrW(&HF0DA)
        Me.LabelX9.SymbolSize = 10.0!
        Me.LabelX9.TabIndex = 41
        Me.LabelX9.Text = "Framwork"
        Me.LabelX9.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'lblWindowsVersion
        '
        '
        '
        '
        Me.lblWindowsVersion.Border.Class = "TextBoxBorder"
        Me.lblWindowsVersion.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblWindowsVersion.Location = New System.Drawing.Point(370, 75)
        Me.lblWindowsVersion.Name = "lblWindowsVersion"
        Me.lblWindowsVersion.PreventEnterBeep = True
        Me.lblWindowsVersion.Size = New System.Drawing.Size(222, 21)
        Me.lblWindowsVersion.TabIndex = 42
        '
        'lblFrameWork
        '
        '
        '
        '
        Me.lblFrameWork.Border.Class = "TextBoxBorder"
        Me.lblFrameWork.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblFrameWork.Location = New System.Drawing.Point(370, 100)
        Me.lblFrameWork.Name = "lblFrameWork"
        Me.lblFrameWork.PreventEnterBeep = True
        Me.lblFrameWork.Size = New System.Drawing.Size(222, 21)
        Me.lblFrameWork.TabIndex = 43
        '
        'txtName
        '
        '
        '
        '
        Me.txtName.Border.Class = "TextBoxBorder"
        Me.txtName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtName.Location = New System.Drawing.Point(112, 3)
        Me.txtName.Name = "txtName"
        Me.txtName.PreventEnterBeep = True
        Me.txtName.Size = New System.Drawing.Size(146, 21)
        Me.txtName.TabIndex = 44
        '
        'TxtUName
        '
        '
        '
        '
        Me.TxtUName.Border.Class = "TextBoxBorder"
        Me.TxtUName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TxtUName.Location = New System.Drawing.Point(112, 28)
        Me.TxtUName.Name = "TxtUName"
        Me.TxtUName.PreventEnterBeep = True
        Me.TxtUName.Size = New System.Drawing.Size(146, 21)
        Me.TxtUName.TabIndex = 45
        '
        'txtIP
        '
        '
        '
        '
        Me.txtIP.Border.Class = "TextBoxBorder"
        Me.txtIP.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtIP.Location = New System.Drawing.Point(112, 76)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.PreventEnterBeep = True
        Me.txtIP.Size = New System.Drawing.Size(146, 21)
        Me.txtIP.TabIndex = 46
        '
        'txtMacAddress
        '
        '
        '
        '
        Me.txtMacAddress.Border.Class = "TextBoxBorder"
        Me.txtMacAddress.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtMacAddress.Location = New System.Drawing.Point(112, 101)
        Me.txtMacAddress.Name = "txtMacAddress"
        Me.txtMacAddress.PreventEnterBeep = True
        Me.txtMacAddress.Size = New System.Drawing.Size(146, 21)
        Me.txtMacAddress.TabIndex = 47
        '
        'lblLastTime
        '
        '
        '
        '
        Me.lblLastTime.Border.Class = "TextBoxBorder"
        Me.lblLastTime.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblLastTime.Location = New System.Drawing.Point(112, 126)
        Me.lblLastTime.Name = "lblLastTime"
        Me.lblLastTime.PreventEnterBeep = True
        Me.lblLastTime.Size = New System.Drawing.Size(146, 21)
        Me.lblLastTime.TabIndex = 48
        '
        'cmbSub1
        '
        Me.cmbSub1.DisplayMember = "Text"
        Me.cmbSub1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSub1.FormattingEnabled = True
        Me.cmbSub1.ItemHeight = 15
        Me.cmbSub1.Location = New System.Drawing.Point(370, 51)
        Me.cmbSub1.Name = "cmbSub1"
        Me.cmbSub1.Size = New System.Drawing.Size(103, 21)
        Me.cmbSub1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.cmbSub1.TabIndex = 49
        '
        'cmbSub2
        '
        Me.cmbSub2.DisplayMember = "Text"
        Me.cmbSub2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSub2.FormattingEnabled = True
        Me.cmbSub2.ItemHeight = 15
        Me.cmbSub2.Location = New System.Drawing.Point(474, 51)
        Me.cmbSub2.Name = "cmbSub2"
        Me.cmbSub2.Size = New System.Drawing.Size(103, 21)
        Me.cmbSub2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.cmbSub2.TabIndex = 50
        '
        'cmbSub3
        '
        Me.cmbSub3.DisplayMember = "Text"
        Me.cmbSub3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSub3.FormattingEnabled = True
        Me.cmbSub3.ItemHeight = 15
        Me.cmbSub3.Location = New System.Drawing.Point(577, 51)
        Me.cmbSub3.Name = "cmbSub3"
        Me.cmbSub3.Size = New System.Drawing.Size(103, 21)
        Me.cmbSub3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.cmbSub3.TabIndex = 51
        '
        'CmbBu
        '
        Me.CmbBu.DisplayMember = "Text"
        Me.CmbBu.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbBu.FormattingEnabled = True
        Me.CmbBu.ItemHeight = 15
        Me.CmbBu.Location = New System.Drawing.Point(112, 52)
        Me.CmbBu.Name = "CmbBu"
        Me.CmbBu.Size = New System.Drawing.Size(146, 21)
        Me.CmbBu.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.CmbBu.TabIndex = 52
        '
        'Spr
        '
        Me.Spr.AccessibleDescription = "Spr, Sheet1, Row 0, Column 0, "
        Me.Spr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Spr.FocusRenderer = EnhancedFocusIndicatorRenderer1
        Me.Spr.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.Spr.HorizontalScrollBar.Name = ""
        Me.Spr.HorizontalScrollBar.Renderer = EnhancedScrollBarRenderer1
        Me.Spr.Location = New System.Drawing.Point(0, 157)
        Me.Spr.Name = "Spr"
        Me.Spr.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.Spr_Sheet1})
        Me.Spr.Size = New System.Drawing.Size(683, 241)
        Me.Spr.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Office2007
        Me.Spr.TabIndex = 53
        '
        'Spr_Sheet1
        '
        Me.Spr_Sheet1.Reset()
        Me.Spr_Sheet1.SheetName = "Sheet1"
        '  Formulas and custom names must be loaded with R1C1 reference style
        Me.Spr_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.Spr_Sheet1.ColumnCount = 11
        Me.Spr_Sheet1.RowCount = 10
        Me.Spr_Sheet1.ActiveSkin = FarPoint.Win.Spread.DefaultSkins.Default
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.Locked = False
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.Parent = "ColumnFooterEnhanced"
        Me.Spr_Sheet1.ColumnFooter.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.Locked = False
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.Parent = "CornerEnhanced"
        Me.Spr_Sheet1.ColumnFooterSheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 0).Value = "컴퓨터이름"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 1).Value = "사용자이름"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 2).Value = "부서"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 3).Value = "세부부서1"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 4).Value = "세부부서2"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 5).Value = "세부부서3"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 6).Value = "IP"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 7).Value = "최종접속일"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 8).Value = "Mac Address"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 9).Value = "Windows 버전"
        Me.Spr_Sheet1.ColumnHeader.Cells.Get(0, 10).Value = "FrameWork 버전"
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.Locked = False
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.Parent = "ColumnHeaderEnhanced"
        Me.Spr_Sheet1.ColumnHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        Me.Spr_Sheet1.Columns.Get(0).Label = "컴퓨터이름"
        Me.Spr_Sheet1.Columns.Get(0).Locked = True
        Me.Spr_Sheet1.Columns.Get(0).Width = 91.0!
        Me.Spr_Sheet1.Columns.Get(1).Label = "사용자이름"
        Me.Spr_Sheet1.Columns.Get(1).Locked = True
        Me.Spr_Sheet1.Columns.Get(1).Width = 90.0!
        Me.Spr_Sheet1.Columns.Get(2).Label = "부서"
        Me.Spr_Sheet1.Columns.Get(2).Locked = True
        Me.Spr_Sheet1.Columns.Get(2).Width = 70.0!
        Me.Spr_Sheet1.Columns.Get(3).Label = "세부부서1"
        Me.Spr_Sheet1.Columns.Get(3).Locked = True
        Me.Spr_Sheet1.Columns.Get(3).Width = 70.0!
        Me.Spr_Sheet1.Columns.Get(4).Label = "세부부서2"
        Me.Spr_Sheet1.Columns.Get(4).Locked = True
        Me.Spr_Sheet1.Columns.Get(4).Width = 70.0!
        Me.Spr_Sheet1.Columns.Get(5).Label = "세부부서3"
        Me.Spr_Sheet1.Columns.Get(5).Locked = True
        Me.Spr_Sheet1.Columns.Get(5).Width = 70.0!
        Me.Spr_Sheet1.Columns.Get(6).Label = "IP"
        Me.Spr_Sheet1.Columns.Get(6).Locked = True
        Me.Spr_Sheet1.Columns.Get(6).Width = 110.0!
        Me.Spr_Sheet1.Columns.Get(7).Label = "최종접속일"
        Me.Spr_Sheet1.Columns.Get(7).Locked = True
        Me.Spr_Sheet1.Columns.Get(7).Width = 110.0!
        Me.Spr_Sheet1.Columns.Get(8).Label = "Mac Address"
        Me.Spr_Sheet1.Columns.Get(8).Locked = True
        Me.Spr_Sheet1.Columns.Get(8).Width = 110.0!
        Me.Spr_Sheet1.Columns.Get(9).Label = "Windows 버전"
        Me.Spr_Sheet1.Columns.Get(9).Locked = True
        Me.Spr_Sheet1.Columns.Get(9).Width = 110.0!
        Me.Spr_Sheet1.Columns.Get(10).Label = "FrameWork 버전"
        Me.Spr_Sheet1.Columns.Get(10).Locked = True
        Me.Spr_Sheet1.Columns.Get(10).Width = 110.0!
        Me.Spr_Sheet1.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.DefaultStyle.Locked = False
        Me.Spr_Sheet1.DefaultStyle.Parent = "DataAreaDefault"
        Me.Spr_Sheet1.FilterBar.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.FilterBar.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.FilterBar.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.FilterBar.DefaultStyle.Locked = False
        Me.Spr_Sheet1.FilterBar.DefaultStyle.Parent = "FilterBarEnhanced"
        Me.Spr_Sheet1.FilterBar.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        Me.Spr_Sheet1.FilterBarHeaderStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.Spr_Sheet1.FilterBarHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Spr_Sheet1.FilterBarHeaderStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
        Me.Spr_Sheet1.FilterBarHeaderStyle.Locked = False
        Me.Spr_Sheet1.FilterBarHeaderStyle.Parent = "RowHeaderEnhanced"
        EnhancedRowHeaderRenderer1.BackColor = System.Drawing.SystemColors.Control
        EnhancedRowHeaderRenderer1.BackColor2 = System.Drawing.Color.Empty
        EnhancedRowHeaderRenderer1.DarkColor = System.Drawing.Color.Empty
        EnhancedRowHeaderRenderer1.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        EnhancedRowHeaderRenderer1.ForeColor = System.Drawing.SystemColors.ControlText
        EnhancedRowHeaderRenderer1.HorizontalAlignment = FarPoint.Win.HorizontalAlignment.Left
        EnhancedRowHeaderRenderer1.LightColor = System.Drawing.Color.Empty
        EnhancedRowHeaderRenderer1.Name = "EnhancedRowHeaderRenderer3"
        EnhancedRowHeaderRenderer1.TextRotationAngle = 0.0R
        EnhancedRowHeaderRenderer1.VerticalAlignment = FarPoint.Win.VerticalAlignment.Top
        Me.Spr_Sheet1.FilterBarHeaderStyle.Renderer = EnhancedRowHeaderRenderer1
        Me.Spr_Sheet1.FilterBarHeaderStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Bottom
        Me.Spr_Sheet1.FilterBarHeaderStyle.VisualStyles = FarPoint.Win.VisualStyles.Off
        Me.Spr_Sheet1.RowHeader.Columns.Default.Resizable = False
        Me.Spr_Sheet1.RowHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.RowHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.RowHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.RowHeader.DefaultStyle.Locked = False
        Me.Spr_Sheet1.RowHeader.DefaultStyle.Parent = "RowHeaderEnhanced"
        Me.Spr_Sheet1.RowHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        Me.Spr_Sheet1.SheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.SheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.Spr_Sheet1.SheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        Me.Spr_Sheet1.SheetCornerStyle.Locked = False
        Me.Spr_Sheet1.SheetCornerStyle.Parent = "CornerEnhanced"
        Me.Spr_Sheet1.SheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top
        '  There is no custom name to load
        Me.Spr_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbl)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 398)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(683, 63)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "안  내"
        '
        'lbl
        '
        '
        '
        '
        Me.lbl.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbl.Location = New System.Drawing.Point(3, 17)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(677, 43)
        Me.lbl.TabIndex = 0
        Me.lbl.Text = "   부서입력:  병동 11 => 스테이션1자리"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkIsMessages)
        Me.Panel1.Controls.Add(Me.lblFrameWork)
        Me.Panel1.Controls.Add(Me.lblWindowsVersion)
        Me.Panel1.Controls.Add(Me.cmbSub1)
        Me.Panel1.Controls.Add(Me.lblLastTime)
        Me.Panel1.Controls.Add(Me.txtMacAddress)
        Me.Panel1.Controls.Add(Me.txtIP)
        Me.Panel1.Controls.Add(Me.CmbBu)
        Me.Panel1.Controls.Add(Me.TxtUName)
        Me.Panel1.Controls.Add(Me.btnExit)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnDelete)
        Me.Panel1.Controls.Add(Me.btnSave)
        Me.Panel1.Controls.Add(Me.txtName)
        Me.Panel1.Controls.Add(Me.LabelX3)
        Me.Panel1.Controls.Add(Me.LabelX1)
        Me.Panel1.Controls.Add(Me.LabelX2)
        Me.Panel1.Controls.Add(Me.cmbSub3)
        Me.Panel1.Controls.Add(Me.LabelX4)
        Me.Panel1.Controls.Add(Me.cmbSub2)
        Me.Panel1.Controls.Add(Me.LabelX5)
        Me.Panel1.Controls.Add(Me.LabelX6)
        Me.Panel1.Controls.Add(Me.LabelX7)
        Me.Panel1.Controls.Add(Me.LabelX8)
        Me.Panel1.Controls.Add(Me.LabelX9)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(683, 157)
        Me.Panel1.TabIndex = 55
        '
        'btnExit
        '
        Me.btnExit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExit.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnExit.Location = New System.Drawing.Point(615, 6)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(65, 34)
        Me.btnExit.Symbol = ChrW(&HF00D)
        Me.btnExit.SymbolColor = System.Drawing.Color.Red
        Me.btnExit.SymbolSize = 15.0!
        Me.btnExit.TabIndex = 56
        Me.btnExit.Text = "종료(&X)"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnCancel.Location = New System.Drawing.Point(548, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(65, 34)
        Me.btnCancel.Symbol = ChrW(&HF01E)
        Me.btnCancel.SymbolSize = 15.0!
        Me.btnCancel.TabIndex = 55
        Me.btnCancel.Text = "취소(&C)"
        '
        'btnDelete
        '
        Me.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDelete.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.btnDelete.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnDelete.Location = New System.Drawing.Point(481, 6)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(65, 34)
        Me.btnDelete.Symbol = ChrW(&HF014)
        Me.btnDelete.SymbolSize = 15.0!
        Me.btnDelete.TabIndex = 54
        Me.btnDelete.Text = "삭제(&D)"
        '
        'btnSave
        '
        Me.btnSave.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSave.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.btnSave.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnSave.Location = New System.Drawing.Point(414, 6)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(65, 34)
        Me.btnSave.Symbol = ChrW(&HF0C7)
        Me.btnSave.SymbolSize = 15.0!
        Me.btnSave.TabIndex = 53
        Me.btnSave.Text = "저장(&S)"
        '
        'chkIsMessages
        '
        Me.chkIsMessages.AutoSize = True
        Me.chkIsMessages.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.chkIsMessages.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.chkIsMessages.Location = New System.Drawing.Point(264, 6)
        Me.chkIsMessages.Name = "chkIsMessages"
        Me.chkIsMessages.Size = New System.Drawing.Size(134, 18)
        Me.chkIsMessages.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.chkIsMessages.TabIndex = 57
        Me.chkIsMessages.Text = "쪽지 팝업 사용안함"
        '
        'frmComputer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(683, 461)
        Me.Controls.Add(Me.Spr)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmComputer"
        Me.Text = "컴퓨터등록"
        CType(Me.Spr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Spr_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX8 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX9 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblWindowsVersion As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblFrameWork As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents TxtUName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtIP As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtMacAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblLastTime As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cmbSub1 As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents cmbSub2 As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents cmbSub3 As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents CmbBu As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents Spr As FarPoint.Win.Spread.FpSpread
    Friend WithEvents Spr_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl As DevComponents.DotNetBar.LabelX
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnExit As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnDelete As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnSave As DevComponents.DotNetBar.ButtonX
    Friend WithEvents chkIsMessages As DevComponents.DotNetBar.Controls.CheckBoxX
End Class
