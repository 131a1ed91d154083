' Decides when this machine should update itself and passes the other background jobs through to
' their services. AutoUpdate checks the connection and the time window first. TryAutoUpdate then
' refreshes the last-update date from the server record and asks getSetting whether an update is
' due. That check has two modes, chosen by SettingManager.SetUpdateTime: a fixed daily clock time,
' or a rule of two days after the last update unless postponed further.
Imports pelnodexModCommon
Imports galvaVo.Controllers
Imports ConvenientLib.Networks

Namespace Controllers
Public Class ClickDemonController
    Private _localIpString As String

    ''' <summary>
    ''' Cached after the first non-blank result; if GetLocalIpAddress yields Nothing, every access
    ''' tries again.
    ''' </summary>
    Private ReadOnly Property LocalIpString As String
        Get
            If String.IsNullOrWhiteSpace(_localIpString) Then
                _localIpString = NetworkUtils.GetLocalIpAddress()?.ToString()
            End If

            Return _localIpString
        End Get
    End Property

    Private service As ClickDemonService
    Private alterTableService As AlterTablesService
    Private kHealthService As KHealthService
    Private socketDaemonService As ClickSocketDaemonService

    Public Sub New(view As IClickDemon)
        Me.service = New ClickDemonService
        Me.alterTableService = New AlterTablesService
        Me.kHealthService = New KHealthService
        Me.socketDaemonService = New ClickSocketDaemonService

        view.SetController(Me)
        ' Clears any postponement left from an earlier run, so the two-day rule alone sets the
        ' first due time.
        SettingManager.NextAutoUpdateDate = DateTime.MinValue
        SettingManager.updateHoldTimes = 0
    End Sub

    Public Sub UpdateGongjiCom()
        Me.service.UpdateGongjiCom()
    End Sub

    Friend Sub Backup(type As BackupType)
        Me.service.Backup(type)
    End Sub

    Friend Sub CertificationDistribution()
        Me.service.CertificationDistribution()
    End Sub

    Friend Sub TtsVoiceSpeak()
        Me.service.TtsVoiceSpeak()
    End Sub

    Friend Sub OpticDataToInput()
        Me.service.OpticDataToInput()
    End Sub

    Friend Sub ShowAlertAddOrder()
        Me.service.ShowAlertAddOrder()
    End Sub

    Friend Sub ShowComputerMessage()
        Me.service.ShowComputerMessage()
    End Sub

    Friend Sub SetUserId()
        Me.service.SetUserId()
    End Sub

    Friend Sub ShowMessage()
        Me.service.ShowMessage()
    End Sub

    Friend Sub SendMessageToPreviousVersionComputer()
        Me.service.SendMessageToPreviousVersionComputer()
    End Sub

    Friend Sub AlterTables()
        Me.alterTableService.Start()
    End Sub

    Friend Sub UpdatePacsReports()
        Me.service.UpdatePacsReports()
    End Sub

    Friend Sub SendKHealthData()
        Me.kHealthService.StartKHealth()
    End Sub

    Friend Sub AutoUpdate()
        ' Returns without acting when there is no connection, the ping fails, or isTimeOver
        ' reports True for "0900" to "1800".
        If modCommon.myCon Is Nothing OrElse Not modCommon.myCon.Ping OrElse isTimeOver("0900", "1800") Then
            Return
        End If

        Me.TryAutoUpdate()
    End Sub

    Private Sub settingUpdate()
        Dim model As pelnodexModels.Cs2002.ProUpdateClient = galvaVo.Models.ProUpdateClientRepository.GetProUpdateClient(My.Computer.Name)
        ' With no server record this falls back to now, which makes getSetting return False for
        ' the rest of today in scheduled mode and for two days otherwise.
        SettingManager.LastAutoUpdateDate = If(model Is Nothing, DateTime.Now, model.Date)
    End Sub

    Private Sub TryAutoUpdate()
        settingUpdate()
        If VersionListRepository.CPMTestUpChk Then
            If Me.getSetting Then
                FormManager.ShowTestAutoUpdate()
            End If
        Else
            If VersionListRepository.IsUpdateExists AndAlso Me.getSetting Then
                ' In scheduled mode the updater starts straight away with no dialog; otherwise the
                ' countdown dialog is shown.
                If SettingManager.SetUpdateTime Then
                    FormManager.UpdateStart()
                Else
                    FormManager.ShowAutoUpdate()
                End If
            End If
        End If
    End Sub

    Private Function getSetting() As Boolean
        If SettingManager.SetUpdateTime Then
            Dim time As String = Format(Now, "HHmm")
            Dim settingTime As String = Format(SettingManager.LastAutoUpdateDate, "yyyyMMddHHmmss")
            Dim todayTime As String = Format(DateTime.Now, "yyyyMMddHHmmss")

            ' The first eight characters are yyyyMMdd, so this blocks a second scheduled update on
            ' any day that already had one.
            If Left(settingTime, 8) >= Left(todayTime, 8) Then
                Return False
            End If

            ' Both sides are HHmm text and compare in clock order: with UpdateTime "1330", "1329"
            ' gives False and "1330" gives True.
            Return Trim(time) >= Trim(SettingManager.UpdateTime)
        Else
            If Not IsDate(SettingManager.LastAutoUpdateDate) Then
                Return False
            End If

            Dim nextTime As DateTime = SettingManager.NextAutoUpdateDate
            Dim twoDaysAfterLast As DateTime = SettingManager.LastAutoUpdateDate.AddDays(2)

            ' The due time is the later of the postponement and two days after the last update.
            ' For example, last update at 10:00 on day D with no postponement gives day D+2 at
            ' 10:00.
            Dim dueTime As String = If(DateTime.Compare(nextTime, twoDaysAfterLast) > 0,
                                  Format(nextTime, "yyyyMMddHHmmss"),
                                  Format(twoDaysAfterLast, "yyyyMMddHHmmss"))

            Dim nowTime As String = Format(DateTime.Now, "yyyyMMddHHmmss")

            ' Fixed-width yyyyMMddHHmmss strings sort in time order, so text comparison works as a
            ' date comparison here.
            If dueTime > nowTime Then
                Return False
            End If

            Return True
        End If
    End Function

    Friend Sub 신장계혈압계연동()
        Me.service.신장계혈압계연동()
    End Sub

    Friend Sub LoadClickSocketDaemon()
        Me.socketDaemonService.Load()
    End Sub
End Class
End Namespace
