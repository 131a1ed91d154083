Option Strict On
Option Explicit On

Namespace My

    'The start: the tray form frmClickDemon (its default instance, which AlterTablesService and AlertCustom use) is the
    'main form, and its controller is created here so that SetController has run before Load enables tmrDemon.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.galvaVo.frmClickDemon
            Dim controller As New Global.galvaVo.Controllers.ClickDemonController(Global.galvaVo.frmClickDemon)
        End Sub
    End Class
End Namespace
