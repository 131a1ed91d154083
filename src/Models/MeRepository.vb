' Reads the me message table for unread messages addressed to this computer and writes notices to
' other computers. MeMessageExists and MeMessageExistsStr apply the same filter.
' SendMessageToPreviousVersionComputers and GetMessageSendedComputers share the sender label and
' time format, so the second can find rows the first wrote within the current hour.
Imports pelnodexModCommon
Imports pelnodexModCommon.Data

Namespace Models
Public Class MeRepository

    Public Shared Function MeMessageExists() As Boolean
        Dim ToDayBefore3Month As String = Format(DateAdd("m", -3, Now), "yyyyMMdd")
        ' Unread means me_chk '0' with an empty me_gubun, within the last three months; the day
        ' setting also caps the date at today, and an option excludes data kinds A and B.
        Dim searchQuery As String = $" 
AND me_susin = '{COMNAME}'  
AND me_gubun = '' 
AND me_chk = '0'
AND me_ymd >= '{ToDayBefore3Month}' "

        'day설정 추가
        If clsBaseList.Exists("msg", "day") Then
            searchQuery &= $" 
AND me_ymd <= '{Now:yyyyMMdd}' "
        End If

        '경과 기록 알림 체크
        If modCommon.BaseListR.메세지.경과기록알림미사용 Then
            searchQuery &= " 
AND me_datagubun NOT IN ('A', 'B')"
        End If

        searchQuery &= " LIMIT 1 "
        Return MeData.GetList("1", searchQuery).Count > 0
    End Function

    Public Shared Function MeMessageExistsStr() As String
        Dim ToDayBefore3Month As String = Format(DateAdd("m", -3, Now), "yyyyMMdd")
        Dim searchQuery As String = $" 
AND me_susin = '{COMNAME}'  
AND me_gubun = '' 
AND me_chk = '0'
AND me_ymd >= '{ToDayBefore3Month}' "

        'day설정 추가
        If clsBaseList.Exists("msg", "day") Then
            searchQuery &= $" 
AND me_ymd <= '{Now:yyyyMMdd}' "
        End If

        '경과 기록 알림 체크
        If modCommon.BaseListR.메세지.경과기록알림미사용 Then
            searchQuery &= " 
AND me_datagubun NOT IN ('A', 'B')"
        End If

        searchQuery &= " LIMIT 1 "

        Dim mdModel = MeData.GetModel("me_ymd, me_songsin, me_time", searchQuery)

        Dim mdFromNick As String = mdModel.songsin
        Dim mdTime As String = Left(mdModel.time, 5)
        Dim mdYmd As String = mdModel.ymd

        ' Any missing field yields an empty string, which ShowAlerts treats as no message.
        If mdYmd = String.Empty Or mdFromNick = String.Empty Or mdTime = String.Empty Then Return ""

        ' Val turns the eight-digit ymd into a number that the 0000-00-00 pattern splits with
        ' dashes, so 12345678 becomes 1234-56-78; the time keeps hours and minutes.
        Return Format(Val(mdYmd), "0000-00-00") & " " & mdTime & "에 " & mdFromNick & "(으)로부터" & vbCrLf

    End Function


    ''' <summary> 이전버전 컴퓨터 들 에게 메세지 발송 </summary>
    ''' <returns>user messageboxshow 여부</returns>
    Public Shared Function SendMessageToPreviousVersionComputers(cominfos As IEnumerable(Of ComputerInfo)) As Boolean
        ' An empty list returns False without writing. Otherwise one multi-row INSERT adds an
        ' unread notice per computer, dated and timed by the database clock with microseconds.
        If cominfos?.Count = 0 Then Return False

        Dim sql = vbNewLine & "INSERT INTO me(me_ymd, me_gubun, me_songsin, me_susin, me_time, me_neyong, me_chk)" & vbNewLine
        sql &= "VALUES " & String.Join(",", GetValues(cominfos))

        My_EXECUTE(myCon, sql, WSREC.DBDir)

        Return True
    End Function

    Private Shared Function GetValues(cominfos As IEnumerable(Of ComputerInfo)) As IEnumerable(Of String)
        Dim vallist As New List(Of String)
        Dim msg = "현재 클릭소프트 프로그램 버전이 매우 낮은 것으로 판단됩니다. 
원활한 프로그램을 사용하기 위해 수동으로 업데이트를 진행해주시길 바랍니다.

< 메인메뉴 상단 → 업데이트_도움말 → 프로그램업데이트 → 업데이트 버튼 클릭 >"

        For Each cominfo In cominfos
            vallist.Add( _
            $"({vbNewLine}" &
            $"DATE_FORMAT(now(), '%Y%m%d'), '', '- IxneNex -', '{modMe.SqlStr(cominfo.ComName, 0)}', " & vbNewLine &
            $"DATE_FORMAT(now(6), '%H:%i:%s %f'), '{msg}', '0'" & vbNewLine &
            ")"
        )
        Next

        Return vallist
    End Function

    Friend Shared Function GetMessageSendedComputers(prevComInfos As IEnumerable(Of ComputerInfo)) As IEnumerable(Of String)

        ' cominfos => computer list
        Dim computers = prevComInfos.Select(Function(x) modMe.SqlStr(x.ComName, 0))
        Dim rtnList As New List(Of String)

        ' Matches today's notices from the same sender whose me_time hour equals the database's
        ' current hour, with names quoted through SqlStr as GetValues stored them.
        Dim sql = $"
SELECT me_susin FROM me
WHERE me_ymd = DATE_FORMAT(now(), '%Y%m%d')
AND me_gubun = ''
AND me_songsin = '- IxneNex -'
AND me_susin IN ('{String.Join("','", computers)}')
AND LEFT(me_time, 2) = DATE_FORMAT(now(), '%H')"

        Using dr = modCommon.MyReader(myCon, sql, WSREC.DBDir)
            While dr.Read()
                rtnList.Add(ConvenientLib.Common.Extensions.DataReaderExtensions.Get(Of String)(dr, "me_susin"))
            End While
        End Using

        Return rtnList

    End Function

End Class
End Namespace
