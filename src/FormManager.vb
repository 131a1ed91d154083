''' <summary>
''' Starts the auto-update flow at most once at a time, skipping when a form named FrmAutoUpdate is
''' already open. Each path creates the form and wires an AutoUpdateController to it. The normal and
''' test paths show the dialog, and the test path relabels its button. UpdateStart never shows the
''' form and calls OnUpdateClicked at once.
''' </summary>
Public Class FormManager
    Public Shared Sub ShowAutoUpdate()
        Dim frm As FrmAutoUpdate

        If Application.OpenForms("FrmAutoUpdate") Is Nothing Then
            frm = New FrmAutoUpdate()
            Dim cont As New AutoUpdateController(frm)
            frm.Show()
        End If
    End Sub

    Public Shared Sub ShowTestAutoUpdate()
        Dim frm As FrmAutoUpdate

        If Application.OpenForms("FrmAutoUpdate") Is Nothing Then
            frm = New FrmAutoUpdate()
            Dim cont As New AutoUpdateController(frm)
            frm.btnUpdate.Text = "테스트업데이트"
            frm.Show()
        End If

    End Sub

    Public Shared Sub UpdateStart()
        Dim frm As FrmAutoUpdate

        If Application.OpenForms("FrmAutoUpdate") Is Nothing Then
            frm = New FrmAutoUpdate()
            Dim cont As New AutoUpdateController(frm)
            cont.OnUpdateClicked()
        End If

    End Sub
End Class
