' Groups jobs that a background daemon triggers, each delegating to another component. Four jobs
' first ask their own DemonComService whether IsDemonCom holds and return silently otherwise, so
' they run only where that check passes. The only shared mutable state is _userId, which SetUserId
' fills from a memory-mapped text entry and ShowMessage reads. ShowMessage calls SetUserId itself
' before using the id.
Imports galvaVo.Models
Imports pelnodexDemonCom.Controllers
Imports pelnodexModCommon.modCommon

Namespace Controllers
Public Class ClickDemonService
    ''' <summary>
    ''' Holds the last non-empty user id read by SetUserId; an empty read keeps the previous value,
    ''' which starts as Nothing.
    ''' </summary>
    Private _userId As String

    ''' <summary>
    ''' 데이터 백업
    ''' </summary>
    Private ReadOnly _backup As New BackUpLogic

    ''' <summary>
    ''' Each DemonComService is built from two strings and queried through IsDemonCom to decide
    ''' whether this computer runs the matching job.
    ''' </summary>
    Private ReadOnly _demonCom As New DemonComService("검안실", "WorkList")

    Private ReadOnly _demonCom_pacs As New DemonComService("Pacs", "Pacs")

    Private ReadOnly _demonCom_lowVersion As New DemonComService("업데이트", "IsLowVersion")

    Private ReadOnly _addOrderAlert As New AddOrderLogic

    Private ReadOnly _demonCom_신장계혈압계연동 As New DemonComService("신장계혈압계연동", "신장계혈압계연동")

    Private ReadOnly Property ComNameOfGongji As String
        Get
            Return ServerSetupRead("00", "125")
        End Get
    End Property

    Public Sub UpdateGongjiCom()
        ' Compares the configured name with this computer's COMNAME, ignoring case, so only the
        ' matching computer starts the updater from the application folder with argument C1.
        If ComNameOfGongji.ToUpper = COMNAME.ToUpper Then
            Dim p As New Process
            p.StartInfo.FileName = Application.StartupPath + "\pelnodexUpdate.exe"
            p.StartInfo.Arguments = "C1"
            p.Start()
        End If
    End Sub

    Public Sub ShowAlertAddOrder()
        Me._addOrderAlert.ShowAlerts()
    End Sub

    Friend Sub ShowComputerMessage()
        Dim ctrl As New ComputerMessageLogic

        ctrl.ShowAlerts()
    End Sub

    Friend Sub ShowMessage()
        ' Refreshes _userId first, so the message call gets the current id, or the previous one if
        ' shared memory is empty.
        SetUserId()
        DllRef("pelnodexBojo.dll", "clsBojo").clickmessageShow(True, _userId)
    End Sub

    Friend Sub SetUserId()
        Dim userId As String = ConvenientLib.Common.MemoryMapped.MemoryMappedEx.ReadText("demon_userid")

        If userId <> "" Then
            Me._userId = userId
        End If
    End Sub

    Public Sub Backup(type As BackupType)
        Select Case type
            Case BackupType.PROCESS
                Me._backup.Backup()
            Case BackupType.SETTING
                Me._backup.LoadSetting()
            Case BackupType.SEND_LOG
                Me._backup.SendLog()
        End Select
    End Sub

    Friend Sub TtsVoiceSpeak()
        If WSREC.ttsYn Then
            ' Setup146 picks the mode: Y broadcasts only on the computer named in Setup147
            ' (trimmed, case-insensitive), C searches the base list by this computer's name, and
            ' any other value does nothing.
            Select Case UCase(WSREC.Setup146)
                Case "Y"
                    If UCase(Trim(WSREC.Setup147)) = UCase(COMNAME) Then
                        TtsLogic.TtsBroadCast("")
                    End If
                Case "C"
                    TtsLogic.TtsBaselistSearch(UCase(COMNAME))
            End Select
        End If
    End Sub

    Public Sub CertificationDistribution()
        DllReflection("csp제증명.dll", "cls제증명").CertificationDistribution()
    End Sub

    Public Sub OpticDataToInput()
        If Not _demonCom.IsDemonCom Then
            Return
        End If
        Dim control As New pelnodexControls.검안실.Controller.OpticInputService(pelnodexControls.검안실.Controller.InputGubun.일위대)
        control.OpticDataToInput()
    End Sub

    Public Sub SendMessageToPreviousVersionComputer()
        If Not _demonCom_lowVersion.IsDemonCom Then
            Return
        End If

        Dim computerMaxVersionInfos = ProUpdateClientRepository.GetComputerMaxVersionInfos
        Dim infos = computerMaxVersionInfos.Where(
            Function(s)
                ' Keeps computers whose highest reported version sorts at or below this fixed
                ' version value.
                Return s.Version <= "V10040200"
            End Function
            ).ToList

        If infos.Count = 0 Then
            Return
        End If
        Dim nameList = MeRepository.GetMessageSendedComputers(infos)
        MeRepository.SendMessageToPreviousVersionComputers(infos.Where(
            Function(s)
                ' Drops computers whose names appear in the already-sent list, ignoring case; this
                ' filter is passed unevaluated and runs when the repository enumerates it.
                Return Not nameList.Contains(s.ComName, StringComparer.OrdinalIgnoreCase)
            End Function))
    End Sub

    Public Sub UpdatePacsReports()
        ' Both the Jaboyn setting and this computer's Pacs gate must pass before reports are
        ' processed.
        If Not WSREC.Jaboyn Then
            Return
        End If
        If Not _demonCom_pacs.IsDemonCom Then
            Return
        End If
        Dim rpt = New PacsReportManagement
        rpt.Run()
    End Sub

    Public Sub 신장계혈압계연동()
        If Not _demonCom_신장계혈압계연동.IsDemonCom Then
            Return
        End If
        pelnodexModCommon.cls신장계혈압계연동.신장계혈압계연동()
    End Sub
End Class
End Namespace
