''' <summary>
''' Shows an alert whose title and body come from the shared TempTitle and TempMent values, and
''' records in the shared MsgClose flag whether it was dismissed: False on load, True on either
''' close path. Update stops the frmClickDemon timer, kills every cspmain and cspsetup process,
''' starts cspupdate.exe from the startup folder with "U" and LastVersion, then closes.
''' </summary>
Public Class AlertCustom
    Private Sub AlertCustom_CloseButtonClick(sender As Object, e As EventArgs) Handles MyBase.CloseButtonClick
        MsgClose = True
        Me.Close()
    End Sub

    Private Sub AlertCustom_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabelX1.Text = TempTitle
        LabelX2.Text = TempMent
        MsgClose = False
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        frmClickDemon.tmrDemon.Enabled = False
        KillProgram()
        LabelX2.Text = "업데이트가 완료되면" & vbCrLf & "자동 종료 됩니다."
        Process.Start(Application.StartupPath + "\cspupdate.exe", "U " + LastVersion)?.Dispose()
        MsgClose = True
        Me.Close()
    End Sub

    Private Sub KillProgram()
        Dim myList() As Process = Process.GetProcessesByName("cspmain")
        For i As Integer = 0 To myList.Length - 1
            myList(i).Kill()
        Next

        Dim myLists() As Process = Process.GetProcessesByName("cspsetup")
        For i As Integer = 0 To myLists.Length - 1
            myLists(i).Kill()
        Next
    End Sub
End Class
