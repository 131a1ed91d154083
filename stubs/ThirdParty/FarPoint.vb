' Stand-in for the FarPoint Spread grid (namespaces FarPoint.Win, FarPoint.Win.Spread, FarPoint.Win.Spread.Model and
' FarPoint.Win.Spread.CellType) with only the members that frmComputer uses. The SheetView holds the rows, columns and
' cell values; the FpSpread shows its first sheet in a read-only DataGridView and raises CellClick / CellDoubleClick.
' Members that only carry a look (styles, skins, renderers) are plain properties.
Imports System.ComponentModel

Namespace FarPoint.Win

    Public Enum HorizontalAlignment
        Left
    End Enum

    Public Enum VerticalAlignment
        Top
    End Enum

    Public Enum VisualStyles
        Off
    End Enum

End Namespace

Namespace FarPoint.Win.Spread.Model

    Public Enum ReferenceStyle
        A1
        R1C1
    End Enum

End Namespace

Namespace FarPoint.Win.Spread.CellType

    Public Class EnhancedRowHeaderRenderer
        Public Property Name As String
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property DarkColor As Color
        Public Property LightColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public Property HorizontalAlignment As Global.FarPoint.Win.HorizontalAlignment
        Public Property VerticalAlignment As Global.FarPoint.Win.VerticalAlignment
        Public Property TextRotationAngle As Double
    End Class

End Namespace

Namespace FarPoint.Win.Spread

    Public Enum CellHorizontalAlignment
        Left
        Center
    End Enum

    Public Enum CellVerticalAlignment
        Top
        Bottom
    End Enum

    Public Enum CursorType
        Normal
    End Enum

    Public Class EnhancedFocusIndicatorRenderer
    End Class

    Public Class EnhancedScrollBarRenderer
    End Class

    Public Class FpScrollBarButtonCollection
        ''' <summary>
        ''' The button list is dropped, and nothing ties HorizontalScrollBar to the grid, which
        ''' keeps its own scroll bars. In FarPoint Spread this string names the buttons the scroll
        ''' bar shows.
        ''' </summary>
        Public Sub New(buttons As String)
        End Sub
    End Class

    Public Class SpreadScrollBar
        Public Property Buttons As FpScrollBarButtonCollection
        Public Property Name As String
        Public Property Renderer As Object
    End Class

    Public Class SpreadSkin
    End Class

    Public Class SheetSkin
    End Class

    Public NotInheritable Class DefaultSpreadSkins
        Public Shared ReadOnly Office2007 As New SpreadSkin
    End Class

    Public NotInheritable Class DefaultSkins
        Public Shared ReadOnly [Default] As New SheetSkin
    End Class

    Public Class StyleInfo
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment
        Public Property Locked As Boolean
        Public Property Parent As String
        Public Property Renderer As Object
        Public Property VisualStyles As Global.FarPoint.Win.VisualStyles
    End Class

    ''' <summary>One cell: a view on the value its Cells collection keeps. Text is the value as a string.</summary>
    Public Class Cell
        Private ReadOnly owner As Cells
        Private ReadOnly row As Integer
        Private ReadOnly column As Integer

        Friend Sub New(owner As Cells, row As Integer, column As Integer)
            Me.owner = owner
            Me.row = row
            Me.column = column
        End Sub

        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                owner.Values.TryGetValue(New Point(column, row), v)
                Return v
            End Get
            Set(value As Object)
                owner.SetValue(row, column, value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(Me.Value Is Nothing, "", Convert.ToString(Me.Value))
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property
    End Class

    ''' <summary>The cell values of a sheet's data area or of its column header, by (row, column).</summary>
    Public Class Cells
        Private ReadOnly sheet As SheetView
        Private ReadOnly isHeader As Boolean
        Friend ReadOnly Values As New Dictionary(Of Point, Object)

        Friend Sub New(sheet As SheetView, isHeader As Boolean)
            Me.sheet = sheet
            Me.isHeader = isHeader
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(Me, row, column)
            End Get
        End Property

        Public Function [Get](row As Integer, column As Integer) As Cell
            Return New Cell(Me, row, column)
        End Function

        Friend Sub SetValue(row As Integer, column As Integer, value As Object)
            If value Is Nothing Then
                Values.Remove(New Point(column, row))
            Else
                Values(New Point(column, row)) = value
            End If
            If isHeader Then sheet.OnChanged() Else sheet.OnChanged(row, column)
        End Sub
    End Class

    Public Class Column
        Private ReadOnly sheet As SheetView
        Private ReadOnly index As Integer
        ''' <summary>
        ''' Every column starts at 60, Columns.Default too, and changes only when it is set itself.
        ''' Setting Default.Width here rebuilds the grid but leaves the other columns' widths alone,
        ''' whereas FarPoint Spread gives each column without a width of its own the default
        ''' column's width.
        ''' </summary>
        Private _width As Single = 60

        Friend Sub New(sheet As SheetView, index As Integer)
            Me.sheet = sheet
            Me.index = index
        End Sub

        ''' <summary>The header text: the column header's cell in row 0.</summary>
        Public Property Label As String
            Get
                Return sheet.ColumnHeader.Cells(0, index).Text
            End Get
            Set(value As String)
                sheet.ColumnHeader.Cells(0, index).Value = value
            End Set
        End Property

        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                _width = value
                sheet.OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' Neither property reaches the grid. Every cell stays read-only and every column can be
        ''' resized by dragging, whereas in FarPoint Spread Resizable False keeps the user from
        ''' resizing the column, and Locked governs editing on a protected sheet.
        ''' </summary>
        Public Property Locked As Boolean
        Public Property Resizable As Boolean = True
    End Class

    Public Class Columns
        Private ReadOnly sheet As SheetView
        Private ReadOnly items As New Dictionary(Of Integer, Column)

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
            [Default] = New Column(sheet, -1)
        End Sub

        Public ReadOnly Property [Default] As Column

        Public Function [Get](index As Integer) As Column
            If Not items.ContainsKey(index) Then items(index) = New Column(sheet, index)
            Return items(index)
        End Function
    End Class

    Public Class SheetArea
        Public ReadOnly Property DefaultStyle As New StyleInfo
    End Class

    Public Class SheetColumnHeader
        Inherits SheetArea
        Public ReadOnly Property Cells As Cells

        Friend Sub New(sheet As SheetView)
            Cells = New Cells(sheet, True)
        End Sub
    End Class

    Public Class SheetRowHeader
        Inherits SheetArea
        Public ReadOnly Property Columns As Columns

        Friend Sub New(sheet As SheetView)
            Columns = New Columns(sheet)
        End Sub
    End Class

    ''' <summary>A sheet: RowCount x ColumnCount cells, column labels and widths. Raises Changed for the FpSpread that shows it.</summary>
    Public Class SheetView
        Inherits Component
        Implements ISupportInitialize

        Private _rowCount As Integer
        Private _columnCount As Integer
        Private initializing As Boolean

        ''' <summary>A cell's value changed (row, column), or with row -1 anything else (counts, labels, widths).</summary>
        Friend Event Changed(row As Integer, column As Integer)

        Public Sub New()
            Reset()
        End Sub

        Public Property Cells As Cells
        Public Property Columns As Columns
        Public Property ColumnHeader As SheetColumnHeader
        Public Property RowHeader As SheetRowHeader
        Public Property ColumnFooter As SheetArea
        Public Property FilterBar As SheetArea
        Public Property DefaultStyle As StyleInfo
        Public Property ColumnFooterSheetCornerStyle As StyleInfo
        Public Property FilterBarHeaderStyle As StyleInfo
        Public Property SheetCornerStyle As StyleInfo
        Public Property SheetName As String
        Public Property ReferenceStyle As Model.ReferenceStyle
        Public Property ActiveSkin As SheetSkin

        Public Property RowCount As Integer
            Get
                Return _rowCount
            End Get
            Set(value As Integer)
                _rowCount = Math.Max(value, 0)
                For Each key In Cells.Values.Keys.Where(Function(p) p.Y >= _rowCount).ToList()
                    Cells.Values.Remove(key)
                Next
                OnChanged()
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return _columnCount
            End Get
            Set(value As Integer)
                _columnCount = Math.Max(value, 0)
                For Each key In Cells.Values.Keys.Where(Function(p) p.X >= _columnCount).ToList()
                    Cells.Values.Remove(key)
                Next
                OnChanged()
            End Set
        End Property

        ''' <summary>Back to an empty sheet with no rows or columns.</summary>
        Public Sub Reset()
            Cells = New Cells(Me, False)
            Columns = New Columns(Me)
            ColumnHeader = New SheetColumnHeader(Me)
            RowHeader = New SheetRowHeader(Me)
            ColumnFooter = New SheetArea
            FilterBar = New SheetArea
            DefaultStyle = New StyleInfo
            ColumnFooterSheetCornerStyle = New StyleInfo
            FilterBarHeaderStyle = New StyleInfo
            SheetCornerStyle = New StyleInfo
            _rowCount = 0
            _columnCount = 0
            OnChanged()
        End Sub

        ''' <summary>Empties the values of the cells in the range (dataOnly: the sheet keeps no formatting per cell anyway).</summary>
        Public Sub ClearRange(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer, dataOnly As Boolean)
            For Each key In Cells.Values.Keys.Where(Function(p) p.Y >= row AndAlso p.Y < row + rowCount AndAlso
                                                                 p.X >= column AndAlso p.X < column + columnCount).ToList()
                Cells.Values.Remove(key)
            Next
            OnChanged()
        End Sub

        Friend Sub OnChanged(Optional row As Integer = -1, Optional column As Integer = -1)
            If Not initializing Then RaiseEvent Changed(row, column)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            initializing = False
            OnChanged()
        End Sub
    End Class

    Public Class SheetViewCollection
        Private ReadOnly owner As FpSpread
        Private ReadOnly items As New List(Of SheetView)

        Friend Sub New(owner As FpSpread)
            Me.owner = owner
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As SheetView
            Get
                Return items(index)
            End Get
        End Property

        Public Sub AddRange(sheets As SheetView())
            items.AddRange(sheets)
            owner.ShowSheet(items(0))
        End Sub
    End Class

    Public Class CellClickEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer, column As Integer, columnHeader As Boolean)
            Me.Row = row
            Me.Column = column
            Me.ColumnHeader = columnHeader
        End Sub

        ''' <summary>The clicked row (0 for a click on the column header).</summary>
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        ''' <summary>True when a column header was clicked.</summary>
        Public ReadOnly Property ColumnHeader As Boolean
    End Class

    ''' <summary>The spreadsheet control: shows its first sheet and raises CellClick / CellDoubleClick for a click on a cell
    ''' or on a column header.</summary>
    Public Class FpSpread
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' The grid is read-only and hides its row headers whatever the sheet says, so
        ''' RowHeader.Columns changes nothing that is shown. FarPoint Spread shows row headers and
        ''' lets cells be edited unless they are locked on a protected sheet.
        ''' </summary>
        Private WithEvents grid As New DataGridView With {
            .Dock = DockStyle.Fill, .ReadOnly = True, .RowHeadersVisible = False, .BackgroundColor = SystemColors.Window,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False}
        Private shown As SheetView

        Public Event CellClick(sender As Object, e As CellClickEventArgs)
        Public Event CellDoubleClick(sender As Object, e As CellClickEventArgs)

        Public Sub New()
            Sheets = New SheetViewCollection(Me)
            Controls.Add(grid)
        End Sub

        Public ReadOnly Property Sheets As SheetViewCollection
        Public ReadOnly Property HorizontalScrollBar As New SpreadScrollBar
        Public Property FocusRenderer As Object
        Public Property Skin As SpreadSkin

        ''' <summary>
        ''' The CursorType is ignored and the cursor is set for the whole grid, whereas FarPoint
        ''' Spread sets it only for the area that the type names.
        ''' </summary>
        Public Sub SetCursor(type As CursorType, cursor As Cursor)
            grid.Cursor = cursor
        End Sub

        Friend Sub ShowSheet(sheet As SheetView)
            If shown IsNot Nothing Then RemoveHandler shown.Changed, AddressOf Sheet_Changed
            shown = sheet
            AddHandler shown.Changed, AddressOf Sheet_Changed
            Rebuild()
        End Sub

        Private Sub Sheet_Changed(row As Integer, column As Integer)
            If row < 0 Then
                Rebuild()
            ElseIf row < grid.RowCount AndAlso column >= 0 AndAlso column < grid.ColumnCount Then
                grid.Rows(row).Cells(column).Value = shown.Cells(row, column).Value
            End If
        End Sub

        ' Lays the grid out again from the sheet: columns with their labels and widths, then the rows and their values.
        Private Sub Rebuild()
            If shown Is Nothing Then Return
            grid.Rows.Clear()
            grid.ColumnCount = shown.ColumnCount
            For c = 0 To shown.ColumnCount - 1
                Dim col = shown.Columns.Get(c)
                grid.Columns(c).HeaderText = col.Label
                grid.Columns(c).Width = Math.Max(CInt(col.Width), 2)
                grid.Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            If shown.ColumnCount = 0 Then Return
            grid.RowCount = shown.RowCount
            For Each kv In shown.Cells.Values
                If kv.Key.Y < grid.RowCount AndAlso kv.Key.X < grid.ColumnCount Then grid.Rows(kv.Key.Y).Cells(kv.Key.X).Value = kv.Value
            Next
        End Sub

        Private Sub grid_Click(sender As Object, e As EventArgs) Handles grid.Click
            Dim args = HitCell()
            If args IsNot Nothing Then RaiseEvent CellClick(Me, args)
        End Sub

        Private Sub grid_DoubleClick(sender As Object, e As EventArgs) Handles grid.DoubleClick
            Dim args = HitCell()
            If args IsNot Nothing Then RaiseEvent CellDoubleClick(Me, args)
        End Sub

        ' The cell or column header under the mouse, Nothing elsewhere.
        Private Function HitCell() As CellClickEventArgs
            Dim p = grid.PointToClient(MousePosition)
            Dim hit = grid.HitTest(p.X, p.Y)
            Select Case hit.Type
                Case DataGridViewHitTestType.Cell : Return New CellClickEventArgs(hit.RowIndex, hit.ColumnIndex, False)
                Case DataGridViewHitTestType.ColumnHeader : Return New CellClickEventArgs(0, hit.ColumnIndex, True)
                Case Else : Return Nothing
            End Select
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Rebuild()
        End Sub
    End Class

End Namespace
