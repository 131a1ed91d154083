' Stand-in for the DevExpress controls (namespaces DevExpress.XtraEditors, DevExpress.Utils, DevExpress.Utils.Layout and
' DevExpress.Utils.Svg): thin subclasses of the WinForms controls with only the members that FrmAutoUpdate uses.
' Members that only carry a look (skins, icons, SVG images) are plain properties.
Imports System.ComponentModel

Namespace DevExpress.Utils

    ''' <summary>Font and ForeColor of a control: setting them sets the control's own.</summary>
    Public Class AppearanceObject
        Private ReadOnly owner As Control

        Friend Sub New(owner As Control)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' Options is never read. Font and ForeColor reach the control whatever UseFont and
        ''' UseForeColor say, whereas DevExpress applies an appearance's font or colour only while
        ''' the matching Use option is True.
        ''' </summary>
        Public ReadOnly Property Options As New AppearanceOptions

        Public Property Font As Font
            Get
                Return owner.Font
            End Get
            Set(value As Font)
                owner.Font = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return owner.ForeColor
            End Get
            Set(value As Color)
                owner.ForeColor = value
            End Set
        End Property
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
    End Class

End Namespace

Namespace DevExpress.Utils.Svg

    Public Class SvgImage
    End Class

End Namespace

Namespace DevExpress.Utils.Layout

    ' Values as in System.Windows.Forms.FlowDirection.
    Public Enum StackPanelLayoutDirection
        LeftToRight = 0
        RightToLeft = 2
    End Enum

    ' Values as in System.Windows.Forms.SizeType.
    Public Enum TablePanelEntityStyle
        Absolute = 1
        Relative = 2
    End Enum

    ''' <summary>Lays its controls out one after another in LayoutDirection.</summary>
    Public Class StackPanel
        Inherits FlowLayoutPanel
        Implements ISupportInitialize

        ''' <summary>
        ''' As a FlowLayoutPanel with WrapContents left True, the panel moves controls that do not
        ''' fit onto a new line, whereas DevExpress's StackPanel keeps them in one line.
        ''' </summary>
        Public Property LayoutDirection As StackPanelLayoutDirection
            Get
                Return CType(FlowDirection, StackPanelLayoutDirection)
            End Get
            Set(value As StackPanelLayoutDirection)
                FlowDirection = CType(value, FlowDirection)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TablePanelColumn
        Public Sub New(style As TablePanelEntityStyle, width As Single)
            Me.Style = style
            Me.Width = width
        End Sub
        Public ReadOnly Property Style As TablePanelEntityStyle
        Public ReadOnly Property Width As Single
    End Class

    Public Class TablePanelRow
        Public Sub New(style As TablePanelEntityStyle, height As Single)
            Me.Style = style
            Me.Height = height
        End Sub
        Public ReadOnly Property Style As TablePanelEntityStyle
        Public ReadOnly Property Height As Single
    End Class

    ''' <summary>A table layout whose Columns and Rows (Relative = percent, Absolute = pixels) take effect at EndInit.
    ''' SetColumn / SetRow place a control in a cell.</summary>
    Public Class TablePanel
        Inherits TableLayoutPanel
        Implements ISupportInitialize

        Public ReadOnly Property Columns As New List(Of TablePanelColumn)
        Public ReadOnly Property Rows As New List(Of TablePanelRow)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ColumnStyles.Clear()
            RowStyles.Clear()
            ColumnCount = Columns.Count
            RowCount = Rows.Count
            For Each c In Columns
                ColumnStyles.Add(New ColumnStyle(CType(c.Style, SizeType), c.Width))
            Next
            For Each r In Rows
                RowStyles.Add(New RowStyle(CType(r.Style, SizeType), r.Height))
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Enum ImageAlignToText
        LeftCenter
    End Enum

    Public Class FormIconOptions
        Public Property Image As Image
    End Class

    Public Class UserLookAndFeel
        Public Property SkinName As String
        Public Property UseDefaultLookAndFeel As Boolean
    End Class

    Public Class LabelControlImageOptions
        Public Property SvgImage As DevExpress.Utils.Svg.SvgImage
        Public Property SvgImageSize As Size
    End Class

    Public Class XtraForm
        Inherits Form
        Public ReadOnly Property IconOptions As New FormIconOptions
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel
    End Class

    ''' <summary>A panel with a border.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            Appearance = New DevExpress.Utils.AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As DevExpress.Utils.AppearanceObject
        Public Property ImageAlignToText As ImageAlignToText
        Public ReadOnly Property ImageOptions As New LabelControlImageOptions
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            Appearance = New DevExpress.Utils.AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As DevExpress.Utils.AppearanceObject
    End Class

End Namespace
