' Stand-in for the DevComponents DotNetBar controls (namespaces DevComponents.DotNetBar and DevComponents.DotNetBar.Controls):
' thin subclasses of the WinForms controls with only the members that the forms' Designer files and code use.
' Members that only carry a look (styles, colors, symbols, corners) are plain properties.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    Public Enum eCornerType
        Square
    End Enum

    Public Enum eStyleBorderType
        Solid
    End Enum

    Public Enum eDotNetBarStyle
        Office2007
        Office2010
        StyleManagerControlled
    End Enum

    Public Enum eButtonColor
        Office2007WithBackground
        BlueWithBackground
    End Enum

    Public Enum eBarType
        StatusBar
    End Enum

    Public Enum eTabStripAlignment
        Bottom
    End Enum

    Public Enum eMenuVisibility
        VisibleAlways
    End Enum

    Public Enum eBallonStyle
        Office2007Alert
    End Enum

    ''' <summary>The look of a control's background or border (BackgroundStyle, Border, BackStyle).</summary>
    Public Class ElementStyle
        Public Property [Class] As String
        Public Property CornerType As eCornerType
        Public Property BorderColor As Color
        Public Property BorderBottom As eStyleBorderType
        Public Property BorderLeft As eStyleBorderType
        Public Property BorderRight As eStyleBorderType
        Public Property BorderTop As eStyleBorderType
        Public Property BorderBottomWidth As Integer
        Public Property BorderLeftWidth As Integer
        Public Property BorderRightWidth As Integer
        Public Property BorderTopWidth As Integer
    End Class

    Public Class RoundRectangleShapeDescriptor
    End Class

    Public Class OfficeForm
        Inherits Form
        Public Property EnableGlass As Boolean
    End Class

    ''' <summary>A borderless pop-up form with a close button at its top right, which raises CloseButtonClick.</summary>
    Public Class Balloon
        Inherits Form

        Private WithEvents closeButton As New Button With {.Text = "×", .FlatStyle = FlatStyle.Flat, .Size = New Size(18, 18),
                                                            .TabStop = False, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}

        Public Event CloseButtonClick As EventHandler

        Public Property BackColor2 As Color
        Public Property BorderColor As Color
        Public Property CaptionFont As Font
        Public Property Style As eBallonStyle

        Public Sub New()
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            ShowInTaskbar = False
            TopMost = True
            Controls.Add(closeButton)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            closeButton.Location = New Point(ClientSize.Width - closeButton.Width - 2, 2)
            closeButton.BringToFront()
            MyBase.OnLoad(e)
        End Sub

        Private Sub closeButton_Click(sender As Object, e As EventArgs) Handles closeButton.Click
            RaiseEvent CloseButtonClick(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class LabelX
        Inherits Label

        Private _textAlignment As StringAlignment

        Public Sub New()
            TextAlign = ContentAlignment.MiddleLeft
        End Sub

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Symbol As String
        Public Property SymbolSize As Single
        Public Property WordWrap As Boolean

        ''' <summary>Horizontal placement of the text (the text is always centred vertically).</summary>
        Public Property TextAlignment As StringAlignment
            Get
                Return _textAlignment
            End Get
            Set(value As StringAlignment)
                _textAlignment = value
                Select Case value
                    Case StringAlignment.Near : TextAlign = ContentAlignment.MiddleLeft
                    Case StringAlignment.Center : TextAlign = ContentAlignment.MiddleCenter
                    Case Else : TextAlign = ContentAlignment.MiddleRight
                End Select
            End Set
        End Property
    End Class

    Public Class ButtonX
        Inherits Button
        Public Property ColorTable As eButtonColor
        Public Property Shape As RoundRectangleShapeDescriptor
        Public Property Style As eDotNetBarStyle
        Public Property Symbol As String
        Public Property SymbolColor As Color
        Public Property SymbolSize As Single
    End Class

    Public Class BaseItem
        Inherits Component
        Public Property Name As String
    End Class

    Public Class ProgressBarItem
        Inherits BaseItem
        Public ReadOnly Property BackStyle As New ElementStyle
        Public Property ChunkGradientAngle As Single
        Public Property MenuVisibility As eMenuVisibility
        Public Property RecentlyUsed As Boolean
        Public Property Width As Integer
    End Class

    ''' <summary>A strip (e.g. a status bar) that holds items.</summary>
    Public Class Bar
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' Items only collects the items: the bar neither lays them out nor draws them, so a
        ''' ProgressBarItem added here never shows. DotNetBar's Bar displays each of its items.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of BaseItem)
        Public Property BarType As eBarType
        Public Property DockTabAlignment As eTabStripAlignment
        Public Property IsMaximized As Boolean
        Public Property ItemSpacing As Integer
        Public Property PaddingBottom As Integer
        Public Property PaddingLeft As Integer
        Public Property PaddingRight As Integer
        Public Property PaddingTop As Integer
        Public Property Stretch As Boolean
        Public Property Style As eDotNetBarStyle
        Public Property WrapItemsDock As Boolean

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    Public Class TextBoxX
        Inherits TextBox

        Public ReadOnly Property Border As New ElementStyle
        ''' <summary>When True, Enter does not beep.</summary>
        Public Property PreventEnterBeep As Boolean

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If PreventEnterBeep AndAlso e.KeyChar = ControlChars.Cr Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    Public Class ComboBoxEx
        Inherits ComboBox

        Public Property Style As eDotNetBarStyle

        ' The Designer sets DrawMode OwnerDrawFixed: the items are drawn here as plain text.
        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then
                TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), e.Font, e.Bounds, e.ForeColor,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    Public Class CheckBoxX
        Inherits CheckBox
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Style As eDotNetBarStyle
    End Class

    Public Class ReflectionImage
        Inherits PictureBox
        Public ReadOnly Property BackgroundStyle As New ElementStyle
    End Class

End Namespace
