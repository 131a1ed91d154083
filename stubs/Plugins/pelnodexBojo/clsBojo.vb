' Stands in for the maker's message program pelnodexBojo.dll (쪽지): opens a plain window named frmMessage showing "쪽지".
Public Class clsBojo
    Public Sub clickmessageShow(show As Boolean, userId As String, Optional onCenterScreen As Boolean = False)
        LogCall("clsBojo.clickmessageShow", show, userId, onCenterScreen)
        Dim frm As New Form With {.Name = "frmMessage", .Text = "쪽지"}
        frm.Controls.Add(New Label With {.Text = "쪽지", .Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter})
        If onCenterScreen Then frm.StartPosition = FormStartPosition.CenterScreen
        frm.Show()
    End Sub
End Class
