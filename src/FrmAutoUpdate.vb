Imports pelnodexModels
Imports pelnodexModCommon.modCommon
Imports System.Threading.Thread

Public Class FrmAutoUpdate
    Implements IAutoUpdate
    ''' <summary>
    ''' Set only through SetController, which must run before the form is shown or any button is
    ''' clicked, since every handler calls into it.
    ''' </summary>
    Private _cont As AutoUpdateController
    Private disUpdate As Boolean = False

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim testUpdate As Boolean = False
        ' Only when the button carries the test-update caption does the controller receive a test
        ' flag.
        If btnUpdate.Text = "테스트업데이트" Then
            testUpdate = True
        End If
        _cont.OnUpdateClicked(testUpdate)
    End Sub

    Private Sub FrmAutoUpdate_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        _cont.OnShown()
        ' Postponing is allowed five times: with updateHoldTimes 4 the button stays enabled and
        ' reads (5 / 5), while with 5 it is disabled.
        TenMinuteButtonEnabled = SettingManager.updateHoldTimes < 5
        btnTenMinUpdate.Text = "30분 후에 알림" + vbNewLine + " 5회 까지 가능" &
                               " ( " & SettingManager.updateHoldTimes + 1 & " / 5 ) "
    End Sub

    Private Sub btnTenMinUpdate_Click(sender As Object, e As EventArgs) Handles btnTenMinUpdate.Click
        _cont.OnTenMinuteLater()
        ' Marks the form so notUpdate reports true after closing.
        disUpdate = True
        Close()
    End Sub

    Public Property Sec As Integer Implements IAutoUpdate.Sec
        Get
            ' Val reads leading digits only, so empty or non-numeric label text yields 0.
            Return CInt(Val(lblSec.Text))
        End Get
        Set(value As Integer)
            lblSec.Text = value
        End Set
    End Property

    Public Property TenMinuteButtonEnabled As Boolean Implements IAutoUpdate.TenMinuteButtonEnabled
        Get
            Return btnTenMinUpdate.Enabled
        End Get
        Set(value As Boolean)
            btnTenMinUpdate.Enabled = value
        End Set
    End Property

    Public Property notUpdate As Boolean Implements IAutoUpdate.notUpdate
        Get
            Return disUpdate
        End Get
        Set(value As Boolean)
            disUpdate = value
        End Set
    End Property

    Public Sub SetController(controller As AutoUpdateController) Implements IAutoUpdate.SetController
        _cont = controller
    End Sub

    Private Sub FrmAutoUpdate_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Dispose()
    End Sub

    Private Sub btnSetting_Click(sender As Object, e As EventArgs) Handles btnSetting.Click
        Dim sTime = Format(dtpUpdateTime.Value, "HHmm")

        ' The zero-padded HHmm strings compare correctly as text: 0859 and 1801 are rejected,
        ' while 0900 and 1800 pass.
        If Trim(sTime) < "0900" Or Trim(sTime) > "1800" Then
            Msg("시간은 09:00부터 18:00까지로 설정하세요.!!", MessageBoxButtons.OK, 1, "")
            Exit Sub
        End If
        SettingManager.SetUpdateTime = True
        SettingManager.UpdateTime = Format(dtpUpdateTime.Value, "HHmm")
        ' Closing this way reports notUpdate as true, as postponing does.
        notUpdate = True
        Close()
    End Sub
End Class
