' Exposes the auto-update settings as shared properties over My.MySettings. Each getter reads
' through a new MySettings instance. Each setter assigns one value on a new instance and calls
' Save straight away, so every assignment is persisted on its own and this class keeps no state.
Imports System.Configuration

Public Class SettingManager
    Public Shared Property LastAutoUpdateDate As Date
        Get
            Return (New My.MySettings).LastAutoUpdateDate
        End Get
        Set(value As Date)
            Dim setting As New My.MySettings

            setting.LastAutoUpdateDate = value
            setting.Save()
        End Set
    End Property

    ''' <summary>
    ''' Set 30 minutes ahead on each postponement and reset to DateTime.MinValue at startup and
    ''' before an automatic update, so only a postponement later than the two-day rule moves the due
    ''' time.
    ''' </summary>
    Public Shared Property NextAutoUpdateDate As Date
        Get
            Return (New My.MySettings).NextAutoUpdateDate
        End Get
        Set(value As Date)
            Dim setting As New My.MySettings

            setting.NextAutoUpdateDate = value
            setting.Save()
        End Set
    End Property


    '업데이트 누적횟수
    Public Shared Property updateHoldTimes As Integer
        Get
            Return (New My.MySettings).UpdateHoldTimes
        End Get
        Set(value As Integer)
            Dim setting As New My.MySettings

            setting.UpdateHoldTimes = value
            setting.Save()
        End Set
    End Property

    '지정된 시간에 업데이트 하기
    Public Shared Property SetUpdateTime As Boolean
        Get
            ' True selects the fixed daily time mode in ClickDemonController.getSetting.
            Return (New My.MySettings).SetUpdateTime
        End Get
        Set(value As Boolean)
            Dim setting As New My.MySettings

            setting.SetUpdateTime = value
            setting.Save()
        End Set
    End Property

    Public Shared Property UpdateTime As String
        Get
            ' Compared as text against Now formatted "HHmm", so it must be four zero-padded
            ' digits. With "930", "1000" >= "930" is False because "1" sorts before "9".
            Return (New My.MySettings).UpdateTime
        End Get
        Set(value As String)
            Dim setting As New My.MySettings

            setting.UpdateTime = value
            setting.Save()
        End Set
    End Property


End Class
