' Opens a MySQL connection from settings in an INI file and turns slash-delimited configuration
' strings from modCommon.BaseListR into one settings structure for a messaging and claim gateway.
' dbLoad reads credentials and passes them to a connection class that is loaded at run time.
' GetMedihomeInfo parses the corp-name, IP, port, SMS and wait-time strings and then calls
' GetActiveDoctorCodes. That call queries the doctor table over modCommon.myCon, so myCon must be
' open before GetMedihomeInfo runs once the feature is enabled.
Imports System.IO
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports pelnodexModCommon

Module modClickDemon
    Public m_AlertOnLoad As Balloon
	''' <summary>
	''' Filled only by GetMedihomeInfo. When the feature is not configured, a default instance comes
	''' back: strings Nothing, numbers 0, flags False and reservationDeptCode Nothing.
	''' </summary>
	Structure MedihomeSettingInfo
		Public use As String
        Public smsType As String
        Public gatewayIp As String
		Public requestSms As String
        Public companyName As String
		Public gatewayPort As Integer
		Public gatewayDrive As String
		Public gatewaySport As Integer
        Public introduction As String
        Public waitingCount As Integer
		Public waitingMinutes As Integer
		Public reservationHours As Integer
		Public useDirectSendButton As Boolean '즉시발송 버튼 사용유무
        Public useMiddlePayment As Boolean
        ''' <summary>
        ''' Codes of doctors active today whose doctor_etc15 is "1", in doctor_myung order.
        ''' </summary>
        Public reservationDeptCode As String()
        Public requestSmsDefaultPrice As Double
    End Structure

    ''' <summary>
    ''' ANSI INI reader; it writes at most nSize-1 characters into the buffer and returns the
    ''' default when the key is missing.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Integer, ByVal lpFileName As String, ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' Reads section "0002" of SuClient.ini under AppPath and returns False without connecting if
    ''' the ID or the password is blank. When MsgNonDisplay is True, no message box is shown. On
    ''' success the ByRef dbCon receives the loaded object's Con.
    ''' </summary>
    Public Function dbLoad(ByVal AppPath As String, ByRef dbCon As MySqlConnection, Optional ByRef MsgNonDisplay As Boolean = False) As Boolean
        Dim iniFile As String
        Dim dbID As String, dbIP As String, dbPWD As String, dbDir As String
        Dim hostIP As String, hostPort As String
        ' One 80-character buffer is reused for every key, so any value longer than 79 characters
        ' is cut short.
        Dim ret As System.Text.StringBuilder = New System.Text.StringBuilder(80)
        Dim str As String
        iniFile = AppPath + "SuClient.ini"
        ' The default is a single space, so a missing key is trimmed to an empty string and fails
        ' the checks below.
        GetPrivateProfileString("0002", "01", " ", ret, 80, iniFile)
        str = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "02", " ", ret, 80, iniFile)
        dbIP = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "04", " ", ret, 80, iniFile)
        dbID = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "05", " ", ret, 80, iniFile)
        dbPWD = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "106", " ", ret, 80, iniFile)
        dbDir = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "107", " ", ret, 80, iniFile)
        hostIP = Trim(GetStr(ret.ToString, 0))
        GetPrivateProfileString("0002", "108", " ", ret, 80, iniFile)
        hostPort = Trim(GetStr(ret.ToString, 0))

        ' The ID is checked before the password, so only the first blank field produces a message.
        If Trim(dbID) = "" Then
            If Not MsgNonDisplay Then
                MsgBox("환경설정(클라이언트)을 확인하세요.", MsgBoxStyle.Information, "예 시 정 보 (주)")
            End If
            Return False
        End If
        If Trim(dbPWD) = "" Then
            If Not MsgNonDisplay Then
                MsgBox("환경설정을 확인하세요.", MsgBoxStyle.Information, "예 시 정 보 (주)")
            End If
            Return False
        End If
        ' Fills BasePath only if nothing has set it yet, then loads the class by reflection.
        If modCommon.BasePath = "" Then modCommon.BasePath = AppPath
        Dim baseObj = modCommon.DllReflection("pelnodexConnection.dll", "clsConnection")

        ' Late-bound call whose argument order follows the loaded class: password, IP, ID, then
        ' the directory value read from key 106.
        baseObj.Connection(dbPWD, dbIP, dbID, "", "", 0, dbDir, "", "", AppPath)

        dbCon = baseObj.Con

        baseObj = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Compares "HHmm" strings as text, which orders correctly only if sTime and eTime are
    ''' zero-padded 4-digit values. Example: with sTime "0900", eTime "1800" and a current time of
    ''' 18:30, "1830" &gt; "1800" returns True. Times exactly equal to either bound count as not
    ''' over.
    ''' </summary>
    Public Function isTimeOver(ByVal sTime As String, ByVal eTime As String) As Boolean
        Dim timeString = Format(Now, "HHmm")
        Return If(timeString < sTime OrElse timeString > eTime, True, False)
    End Function

    Public LastVersion As String

    Public MsgOn As Boolean = True
    Public MsgClose As Boolean = True
    Public TempTitle As String = ""        'Message Title
    Public TempMent As String = ""        'Message Content
    Public LineCnt As Integer = 0         'Message Line

    Function GetMedihomeInfo() As MedihomeSettingInfo
        ' Slash-separated wait settings: minutes, waiting count, reservation hours, middle-payment
        ' flag.
        Dim arrCIwaitTime = Strings.Split(modCommon.BaseListR.실손보험청구.ClwaitTime, "/")

        Dim drives As DriveInfo() = DriveInfo.GetDrives()

        Dim arrCIport = Strings.Split(modCommon.BaseListR.실손보험청구.CIport, "/")
        Dim arrCIip = Strings.Split(modCommon.BaseListR.실손보험청구.CIip, "/")
        Dim arrCIcorpName = Strings.Split(modCommon.BaseListR.실손보험청구.CIcorpName, "/")
        Dim RtUse As String = ""
        Dim RtsmsType As String = ""
        Dim RtGwIp As String = ""
        Dim RtReqSms As String = ""
        Dim RtComName As String = ""
        ' The first port segment is the gateway port; an empty value gives 0, and CInt throws on
        ' non-numeric text.
        Dim RtGwPort As Integer = If(arrCIport.Length > 0 AndAlso arrCIport(0) <> "", CInt(arrCIport(0)), 0)
        Dim RtGwDrive As String = ""
        Dim RtGwSport As Integer
        Dim RtGwIntro As String = ""
        Dim reqSmsDefault As Double = 0.0
        ' Split only when CIsms is longer than one character; a single-character value is handled
        ' directly below.
        Dim arrCIsms = If(Len(modCommon.BaseListR.실손보험청구.CIsms) > 1, Strings.Split(modCommon.BaseListR.실손보험청구.CIsms, "/"), Nothing)

        ' A non-empty corp name enables the feature in "prod" mode, and a second segment can
        ' override it. Example: "X/2" gives use "test", "X/0" gives "no", and an unknown code
        ' keeps "prod".
        If arrCIcorpName(0) <> "" Then
            RtUse = "prod"
            RtComName = arrCIcorpName(0)

            If arrCIcorpName.Count > 1 Then
                Select Case arrCIcorpName(1)
                    Case "0" : RtUse = "no"
                    Case "1" : RtUse = "prod"
                    Case "2" : RtUse = "test"
                End Select
            End If
        End If

        ' With no corp name the function returns before the doctor query, so no database access
        ' happens.
        If RtUse = "" Then Return New MedihomeSettingInfo

        ' One segment means the whole CIip is the IP and the drive comes from CIGWdrive. With two
        ' segments ("drive/ip"), CIGWdrive becomes the introduction instead. Three or more
        ' segments leave drive, IP and introduction empty.
        Select Case arrCIip.Count
            Case 1
                RtGwDrive = modCommon.BaseListR.실손보험청구.CIGWdrive
                RtGwIp = modCommon.BaseListR.실손보험청구.CIip
                RtGwIntro = ""
            Case 2
                RtGwDrive = arrCIip(0)
                RtGwIp = arrCIip(1)
                RtGwIntro = modCommon.BaseListR.실손보험청구.CIGWdrive
        End Select

        ' The second port segment selects the SMS type; codes other than 1 to 3 leave it empty.
        If arrCIport.Count > 1 Then
            Select Case arrCIport(1)
                Case "1" : RtsmsType = "click"
                Case "2" : RtsmsType = "kakako"
                Case "3" : RtsmsType = "etc"
            End Select
        End If

        ' Val turns non-numeric text into 0, which the check below then ignores, leaving
        ' gatewaySport 0. A missing third segment gives 20101, and a missing fourth gives a
        ' default price of 10000.
        Dim gwSport As Integer = If(arrCIport.Length > 2 AndAlso arrCIport(2) IsNot Nothing, CInt(Val(arrCIport(2))), 20101)
        reqSmsDefault = If(arrCIport.Length > 3 AndAlso arrCIport(3) IsNot Nothing, Val(arrCIport(3)), 10000)

        If gwSport > 0 Then RtGwSport = gwSport

        ' Codes 4 and 5 behave like 1 and 2 and also turn on the direct-send button. Example: "4"
        ' gives requestSms "reception" with directSend True.
        Dim directSend As Boolean = False
        ' A one-character CIsms is matched whole; a longer one is matched on its first slash
        ' segment, so "2/x" gives "payment".
        If Len(modCommon.BaseListR.실손보험청구.CIsms) = 1 Then
            Select Case modCommon.BaseListR.실손보험청구.CIsms
				Case "1" : RtReqSms = "reception" : Case "2" : RtReqSms = "payment" : Case "3" : RtReqSms = "direct"
                Case "4" : RtReqSms = "reception" : directSend = True
                Case "5" : RtReqSms = "payment" : directSend = True
			End Select
		Else
			If arrCIsms IsNot Nothing AndAlso arrCIsms.Length > 0 Then
				Select Case arrCIsms(0)
					Case "1" : RtReqSms = "reception" : Case "2" : RtReqSms = "payment" : Case "3" : RtReqSms = "direct"
					Case "4" : RtReqSms = "reception" : directSend = True
					Case "5" : RtReqSms = "payment" : directSend = True
				End Select
			End If
		End If

		' The first segment is the wait in minutes; CInt throws if it is not numeric.
		Dim RtWaitMinutes As Integer = If(arrCIwaitTime(0) <> "", CInt(arrCIwaitTime(0)), 0)
        Dim writeWaitingCount As Integer
        Dim reservationHours As Integer
        Dim useMiddlePayment As Boolean
        ' The segment count decides which values are read. Five or more segments match no case, so
        ' count, hours and middle payment keep their defaults.
        Select Case arrCIwaitTime.Count
            Case 1
                writeWaitingCount = 0
                reservationHours = 0
            Case 2
                writeWaitingCount = If(arrCIwaitTime(1) <> "", CInt(arrCIwaitTime(1)), 0)
                reservationHours = 0
            Case 3
                writeWaitingCount = If(arrCIwaitTime(1) <> "", CInt(arrCIwaitTime(1)), 0)
                reservationHours = If(arrCIwaitTime(2) <> "", CInt(arrCIwaitTime(2)), 0)
            Case 4
                writeWaitingCount = If(arrCIwaitTime(1) <> "", CInt(arrCIwaitTime(1)), 0)
                reservationHours = If(arrCIwaitTime(2) <> "", CInt(arrCIwaitTime(2)), 0)
                useMiddlePayment = If(arrCIwaitTime(3) = "1", True, False)
        End Select

        Dim deptCodes = GetActiveDoctorCodes()

        Return New MedihomeSettingInfo With {
			.use = RtUse,
            .smsType = RtsmsType,
            .gatewayIp = RtGwIp,
			.requestSms = RtReqSms,
            .companyName = RtComName,
			.gatewayPort = RtGwPort,
            .gatewayDrive = RtGwDrive,
            .gatewaySport = RtGwSport,
            .introduction = RtGwIntro,
            .waitingCount = writeWaitingCount,
            .waitingMinutes = RtWaitMinutes,
            .reservationHours = reservationHours,
            .useDirectSendButton = directSend,
            .useMiddlePayment = useMiddlePayment,
            .reservationDeptCode = deptCodes,
            .requestSmsDefaultPrice = reqSmsDefault
        }
    End Function

    ''' <summary>
    ''' Returns an empty array when no rows match; it never returns Nothing.
    ''' </summary>
    Private Function GetActiveDoctorCodes() As String()
        Dim result As New List(Of String)
        ' A doctor is active when the start date is on or before today and the stop date is either
        ' blank or on or after today. All dates are compared as yyyymmdd strings.
        Dim SqlStr As String = " SELECT doctor_myung, doctor_code, doctor_kwamok, doctor_name, doctor_etc15 " & vbCrLf &
                               "             FROM doctor " & vbCrLf &
                               "             WHERE (" & vbCrLf &
                               "                 (doctor_jungji = '' AND doctor_ymd <= DATE_FORMAT(now(), '%Y%m%d')) " & vbCrLf &
                               "                 OR " & vbCrLf &
                               "                 (doctor_jungji <> '' AND doctor_ymd <= DATE_FORMAT(now(), '%Y%m%d') AND doctor_jungji >= DATE_FORMAT(now(), '%Y%m%d'))" & vbCrLf &
                               "             )" & vbCrLf &
                               "             ORDER BY doctor_myung ASC "
        ' Uses the shared modCommon.myCon, not the connection returned by dbLoad.
        Dim DbRes As DataTable = modCommon.My_SELECT(modCommon.myCon, SqlStr, modCommon.WSREC.DBDir)
        If DbRes.Rows.Count > 0 Then
            For Each Row As DataRow In DbRes.Rows
                ' Only rows whose trimmed doctor_etc15 equals "1" contribute a code.
                If Trim([Row].Item("doctor_etc15")) = "1" Then
                    ' 예약 진료과목 추가
                    result.Add(Trim([Row].Item("doctor_code")))
                End If
            Next
        End If
        Return result.ToArray()
    End Function
End Module
