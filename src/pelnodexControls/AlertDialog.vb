''' <summary>
''' The alert window of the added-order alerts: the title, the message and an OK button. AddOrderLogic finds the open ones by
''' Name "AlertDialog" and the assembly product "pelnodexControls".
''' </summary>
Public Class AlertDialog
    Inherits Form

    Public WithEvents btnOK As Button
    Private ReadOnly lblTitle As Label
    Private ReadOnly txtBody As TextBox

    Public Sub New(title As String, body As String)
        Name = "AlertDialog"
        Text = "알림"
        ClientSize = New Size(360, 200)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen

        lblTitle = New Label With {.Text = title, .Dock = DockStyle.Top, .Height = 30, .TextAlign = ContentAlignment.MiddleLeft}
        txtBody = New TextBox With {.Text = body, .Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
        btnOK = New Button With {.Name = "btnOK", .Text = "확인", .Dock = DockStyle.Bottom, .Height = 32}

        Controls.Add(txtBody)
        Controls.Add(btnOK)
        Controls.Add(lblTitle)
    End Sub
End Class
