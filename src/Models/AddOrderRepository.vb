' Builds SQL condition fragments for the addorder table from the current user's department and
' computer name, passes them to AddOrderData for reading, and updates single rows by ad_auto with
' escaped values.
Imports pelnodexModCommon
Imports pelnodexModCommon.Data
Imports MySql.Data.MySqlClient

Namespace Models
Public Class AddOrderRepository

    Public Shared Function GetAddOrderList() As List(Of AddOrderModel)

        Dim TodayYmd = Format(Today, "yyyyMMdd")
        Dim ToDayBefore2Month As String = Format(Today.AddMonths(-2), "yyyyMMdd")

        Dim SearchQuery As String = vbCrLf & "AND ad_chk = 'Y' "
        ' With the msg/day setting, orders from the last two months up to today are shown;
        ' otherwise only orders dated or entered today are shown.
        If clsBaseList.Exists("msg", "day") Then
            SearchQuery &= $"{vbCrLf}AND ad_ymd <= '{TodayYmd}'
AND ad_ymd >= '{ToDayBefore2Month}'"
        Else
            SearchQuery &= $"{vbCrLf}AND (ad_ymd = '{TodayYmd}' OR ad_indate LIKE '{TodayYmd}%' )"
        End If

        Select Case userBu
            Case "11"
                ' 부서가 금일 때

                SearchQuery &= vbCrLf & "AND ad_index IN ( '00', '10' ) "
                ' The station filter applies only when stationSql is not 00, and it also requires
                ' a non-empty ad_bscode.
                If stationSql <> "00" Then
                    SearchQuery &= $"AND ad_bscode <> '' {vbCrLf}AND LEFT(ad_bscode, 3) IN ( {stationSql} ) "
                End If
                ' Only rows whose ad_etc1 contains Y followed by this computer's name are returned
                ' for this department.
                SearchQuery &= $" AND ad_etc1 LIKE '%Y{COMNAME}%' "

            Case "06"
                ' 부서가 진료실 일 때
                ' 본인부서만
                SearchQuery &= $"{vbCrLf}AND ad_index IN ( '20', '21', '30', '31' ) {vbCrLf}AND ad_jinchal = '{userPart(0)}' {vbCrLf}AND ad_etc1 LIKE '%Y{COMNAME}%' "

            Case "01", "03"

                SearchQuery &= $" {vbCrLf}AND ad_index = '{userBu}' "

        End Select

        ' Departments other than 11, 06, 01 and 03 get no department filter; rows come oldest
        ' first by ad_time.
        SearchQuery &= vbCrLf & "ORDER BY ad_time ASC "

        Return AddOrderData.GetList("ad_auto, ad_index, ad_chart, ad_suname, ad_jinchal, ad_message, ad_etc1", SearchQuery)
    End Function

    Public Shared Function GetAddOrderComputerInfo(adAuto As Long) As String
        Dim searchQuery As String = $"{vbCrLf}AND ad_auto = {adAuto} {vbCrLf}AND ad_chk = 'Y' "

        Select Case userBu
            Case "11"
                ' 부서가 금일 때
                searchQuery &= $" {vbCrLf}AND ad_etc1 LIKE '%Y{COMNAME}%' "

        End Select

        Return AddOrderData.GetModel("ad_etc1", searchQuery).etc1
    End Function

    Public Shared Sub UpdateComData(comData As String, adAuto As Long)
        
        ' A null value is stored as an empty string.
        Dim sql = $" 
UPDATE addorder SET 
ad_etc1 = '{MySqlHelper.EscapeString(If(comData, ""))}'  
WHERE ad_auto = {adAuto} "
        modCommon.My_EXECUTE(myCon, sql, WSREC.DBDir)
    End Sub

    Public Shared Sub UpdateAdChk(adChk As String, adAuto As Long)

        Dim sql = $" 
UPDATE addorder SET 
ad_chk = '{MySqlHelper.EscapeString(If(adChk, ""))}'  
WHERE ad_auto = {adAuto} "
        modCommon.My_EXECUTE(myCon, sql, WSREC.DBDir)
    End Sub
End Class

End Namespace
