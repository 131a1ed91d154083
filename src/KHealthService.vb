' Launches the KHealth executable from the startup folder with argument d, only when
' DemonComService reports IsDemonCom and the file exists; otherwise it silently does nothing.
Imports System.IO
Imports pelnodexDemonCom.Controllers

Public Class KHealthService
    Private Const FILE_NAME = "pelnodexKHealth.exe"
    Private _demonCom As New DemonComService("K-Health", "Demon")
    Private ReadOnly Property FullPath As String
        Get
            Return Path.Combine(Application.StartupPath, FILE_NAME)
        End Get
    End Property

    Public Sub StartKHealth()
        If Not _demonCom.IsDemonCom Then Exit Sub
        If Not IO.File.Exists(FullPath) Then Exit Sub

        Process.Start(FullPath, "d")
    End Sub

End Class
