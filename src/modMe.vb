' Shared helpers for a client program. The module declares Win32 and WMI interop, builds SQL text
' by concatenation with values escaped through SqlStr, and checks for or creates MySQL tables
' through My_SELECT on the shared myCon connection. It also updates the setup table, finds and
' kills processes, decides whether a stored time plus an interval has passed on the server clock,
' and keeps update log folders and files. An update packet record has three conversions:
' updatePacketMaking fills one, updatePacketToString joins it with bars, and updatePacketToType
' splits such a string back. Module-level fields such as comIP, TheForm and userPart are shared by
' every caller, and KichoTableCreate fills comIP.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports pelnodexControls.fpSpread
Imports FarPoint.Win.Spread.Model
Imports pelnodexModels.clsModels
Imports pelnodexVarSetup.clsVarSetup
Imports System.Math
Imports System.Data.SqlClient
Imports GrapeCity.Spreadsheet
Imports DevExpress.XtraEditors
Imports pelnodexModels

Module modMe

    '/****************************************
    ' Module  : Common Library
    ' Comment : 공통함수 라이브러리 
    '****************************************/

    '/****************************************
    ' NOTIFY 
    ' modMe.NOTIFYICONDATA
    '****************************************/

    Public Structure NOTIFYICONDATA
        Dim cbSize As Long
        Dim mhWnd As Long
        Dim uID As Long
        Dim uFlags As Long
        Dim ucallbackMessage As Long
        Dim hIcon As Long
        ''' <summary>
        ''' The tooltip text is held as a managed String rather than a fixed-size character buffer.
        ''' </summary>
        Dim szTip As String
        Dim tzRect As RECT
    End Structure

    Public Structure RECT
        Dim Left As Long
        Dim Top As Long
        Dim Right As Long
        Dim Bottom As Long
    End Structure

    Private Const NIM_ADD = 0
    Private Const NIM_MODIFY = 1
    Private Const NIM_DELETE = 2

    Private Const NIF_MESSAGE = 1
    Private Const NIF_ICON = 2
    Private Const NIF_TIP = 4

    Public Declare Function timeGetTime Lib "winmm.dll" () As Long

    ''' <summary>
    ''' A single module-wide instance of the structure that any caller can read or modify.
    ''' </summary>
    Public TheForm As NOTIFYICONDATA

    ''' <summary>
    ''' These are the standard Windows mouse message identifiers, kept public so that code elsewhere
    ''' can compare incoming message values with them.
    ''' </summary>
    Public Const WM_LBUTTONDOWN = &H201
    Public Const WM_LBUTTONUP = &H202
    Public Const WM_LBUTTONDBLCLK = &H203
    Public Const WM_RBUTTONDBLCLK = &H206
    Public Const WM_RBUTTONDOWN = &H204
    Public Const WM_RBUTTONUP = &H205
    Public Const WM_MOUSEMOVE = &H200

    ''' <summary>
    ''' KichoTableCreate sets comIP. userBu and stationSql are only declared here and have no
    ''' initial value.
    ''' </summary>
    Public comIP As String
    Public userBu As String
    Public stationSql As String

    ' --------------------------------------------------------------------
    ' REGISTRY FUNCTION & STRUCTURE 
    ' --------------------------------------------------------------------

    ' API
    Public Declare Function ShellAPI Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
    Public Declare Function ShellExecuteAny Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
    Public Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByVal nSize As Long) As Long
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Long) As Long
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal lpReserved As Long, ByVal lpType As Long, ByVal lpData As String, ByVal lpcbData As Long) As Long
    Private Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal hKey As Long, ByVal lpSubKey As String, ByVal phkResult As Long) As Long
    Private Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Long, ByVal lpSubKey As String, ByVal phkResult As Long) As Long
    Private Declare Function RegSetValueExString Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal Reserved As Long, ByVal dwType As Long, ByVal lpValue As String, ByVal cbData As Long) As Long
    Private Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal Reserved As Long, ByVal dwType As Long, ByVal lpData As String, ByVal cbData As Long) As Long
    Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Long, ByVal lpSubKey As String) As Long
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Long, ByVal lpSubKey As String, ByVal ulOptions As Long, ByVal samDesired As Long, ByVal phkResult As Long) As Long
    Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Long, ByVal lpValueName As String) As Long

    ''' <summary>
    ''' These are the standard registry value-type codes and predefined root key handles. As Integer
    ''' literals, the two HKEY values are negative numbers with the high bit set.
    ''' </summary>
    Public Const REG_SZ As Integer = 1
    Public Const REG_BINARY As Integer = 3
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    ' --------------------------------------------------------------------
    ' 윈도우 프로세스 죽이기
    ' --------------------------------------------------------------------

    Public Const TH32CS_SNAPPROCESS As Long = &H2
    ''' <summary>
    ''' PROCESS_TERMINATE is the access right KillPID asks for from OpenProcess, and it is the only
    ''' right TerminateProcess needs.
    ''' </summary>
    Public Const PROCESS_TERMINATE = &H1
    Private Const PROCESS_ALL_ACCESS = &H1F0FFF
    Private Const ProcessID As Integer = 1234

    Public Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    Public Declare Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccessas As Integer, ByVal bInheritHandle As Integer, ByVal dwProcId As Integer) As IntPtr
    Public Declare Function TerminateProcess Lib "kernel32" Alias "TerminateProcess" (ByVal hProcess As IntPtr, ByVal uExitCode As Integer) As Integer
    Public Declare Function CreateToolhelp32Snapshot Lib "kernel32" (ByVal dwFlags As Long, ByVal th32ProcessID As Long) As Long

    Public Declare Function Process32First Lib "kernel32" (ByVal hSnapShot As Long, ByVal lppe As ProcessThread) As Long
    Public Declare Function Process32Next Lib "kernel32" (ByVal hSnapShot As Long, ByVal lppe As ProcessThread) As Long

    Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal Handle As IntPtr) As Integer

    Private Declare Function CreateRemoteThread Lib "kernel32.dll" (ByVal hProcess As Long,
                                                                    ByRef lpThreadAttributes As String, ByVal dwStackSize As Long, ByRef lpStartAddress As Long,
                                                                    ByRef lpParameter As String, ByVal dwCreationFlags As Long, ByRef lpThreadId As Long) As Long

    Private Declare Function GetModuleHandle Lib "kernel32.dll" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Long
    Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As Long, ByVal lpProcName As String) As Long

    ''' <summary>
    ''' The fields follow the toolhelp process entry layout in order, with the executable name kept
    ''' as a managed String.
    ''' </summary>
    Public Structure PROCESSENTRY32
        Dim dwSize As Long
        Dim cntUsage As Long
        Dim th32ProcessID As Long
        Dim th32DefaultHeapID As Long
        Dim th32ModuleID As Long
        Dim cntThreads As Long
        Dim th32ParentProcessID As Long
        Dim pcPriClassBase As Long
        Dim dwFlags As Long
        Dim szExeFile As String
    End Structure
    '-----------------------------------------------=
    Public Function getWindowsVersionDetail(Optional cpuType As String = "", Optional processType As String = "", Optional ByRef buildVersion As String = "", Optional ByRef versionName As String = "") As String
        ' The WMI objects are late-bound, so all member access on them is resolved at run time.
        Dim objWMI As Object, objItem As Object, colItems
        Static curS As Long
        Dim vers() As String


        Try
            If curS <> 0 Then
                Return curS
            End If

            ' GetObject("winmgmts:") binds to local WMI. If more than one operating system
            ' instance is returned, the last one's Version wins, and it is handed back through the
            ' ByRef buildVersion.
            objWMI = GetObject("winmgmts:")
            colItems = objWMI.InstancesOf("Win32_OperatingSystem")
            For Each objItem In colItems
                buildVersion = objItem.Version
            Next

            ' For example, "6.1.7601" splits into "6", "1" and "7601". The outer case "6" and
            ' inner case "1" then return "7". "10.0.19045" returns "10" from the major number
            ' alone, and "5.1.2600" returns "3".
            vers = Split(buildVersion, ".")

            ' Major versions 1 to 4 all give "1". An empty version string splits into one empty
            ' element and falls to Case Else, which returns "0" and sets versionName to "Unkown".
            Select Case vers(0)
                Case "1"
                    versionName = ""
                    Return "1"

                Case "2"
                    versionName = ""
                    Return "1"

                Case "3"
                    versionName = ""
                    Return "1"
                Case "4"
                    versionName = ""
                    Return "1"

                ' If major 5 or 6 comes with a minor number not listed, no inner case matches.
                ' Control then leaves the outer Select and reaches the final Return "".
                Case "5"
                    Select Case vers(1)
                        Case "00", "0"
                            versionName = ""
                            Return "2"
                        Case "1"
                            versionName = ""
                            Return "3"
                        Case "2"
                            versionName = ""
                            Return "4"
                    End Select

                Case "6"
                    Select Case vers(1)
                        Case "0"
                            versionName = ""
                            Return "5"
                        Case "1"
                            versionName = ""
                            Return "7"
                        Case "2"
                            versionName = ""
                            Return "8"
                        Case "3"
                            versionName = ""
                            Return "9"
                        Case "4"
                            versionName = ""
                            Return "10"
                    End Select
                Case "10"
                    versionName = ""
                    Return "10"
                Case Else
                    versionName = "Unkown"
                    Return "0"
            End Select

        Catch ex As Exception

        End Try

        ' This point is reached after any exception, such as WMI being unavailable or a version
        ' with no dot making vers(1) out of range. It is also reached when a major 5 or 6 has an
        ' unlisted minor.
        Return ""
    End Function
    '=-------------------------------------------------
    Public Function GetStr(ByVal Myung As String, Optional ByVal StrSize As Integer = 0) As String

        Dim tmpChar(), StrTmp As String
        Dim i As Integer

        ' StrSize 0, or more than the string's length, means the whole string. A smaller value
        ' keeps only the first StrSize characters.
        If StrSize = 0 Or StrSize > Len(Myung) Then
            StrSize = Len(Myung)
        End If
        ' The array gets StrSize+1 slots and slot 0 stays unused, because Mid is 1-based and the
        ' loop runs from 1. An empty Myung gives StrSize 0, so the loop is skipped and the result
        ' is "".
        ReDim tmpChar(StrSize)
        StrTmp = ""
        For i = 1 To StrSize
            tmpChar(i) = Mid(Myung, i, 1)
            ' NUL characters are dropped and apostrophes become backticks. For example, "O'Neil"
            ' plus a trailing NUL becomes "O`Neil", and the string gets shorter by one.
            If Asc(tmpChar(i)) = 0 Then
                tmpChar(i) = ""
            ElseIf tmpChar(i) = "'" Then
                tmpChar(i) = "`"
            End If
            StrTmp = StrTmp & tmpChar(i)
        Next

        GetStr = StrTmp

    End Function
    '=-------------------------------------------------
    Public Sub KichoTableCreate()

        Dim yearMonth As String

        ' The monthly table is named "ch" followed by the current year and month in yyyyMM form. A
        ' new month's table is therefore created the first time this runs in that month.
        yearMonth = Format(Today, "yyyyMM")

        ' With CreateYn True, each missing table is created. DbDir is passed empty and WSREC.DBDir
        ' is passed as the database name for each one.
        Call TableExist(myCon, "", WSREC.DBDir, "computer", True)
        Call TableExist(myCon, "", WSREC.DBDir, "bs", True)
        Call TableExist(myCon, "", WSREC.DBDir, "bsbase", True)
        Call TableExist(myCon, "", WSREC.DBDir, "me", True)
        Call TableExist(myCon, "", WSREC.DBDir, "cash", True)
        Call TableExist(myCon, "", WSREC.DBDir, "addorder", True)
        Call TableExist(myCon, "", WSREC.DBDir, "reportqueue", True)
        Call TableExist(myCon, "", WSREC.DBDir, "ak", True)
        Call TableExist(myCon, "", WSREC.DBDir, "ch" & yearMonth, True)
        Call TableExist(myCon, "", WSREC.DBDir, "ttsorder", True)
        Call TableExist(myCon, "", WSREC.DBDir, "verlist", True)
        Call TableExist(myCon, "", WSREC.DBDir, "uplist", True)


        ' comIP is looked up from COMNAME only after ComNameSeek has run.
        ComNameSeek()

        comIP = ComputerIPSeek(COMNAME)

    End Sub
    '=----------------------------------------------------------
    Public Sub MentRead(ByRef Ment As String, ByRef Hoching As String)

        ' Both values come from section "멘트" of SuClient.ini in the startup folder, under keys
        ' "01" and "02", and are returned through the ByRef parameters.
        Hoching = IniFile_Read(Application.StartupPath & "\SuClient.ini", "멘트", "01")
        Ment = IniFile_Read(Application.StartupPath & "\SuClient.ini", "멘트", "02")

    End Sub
    '=------------------------------------------------
    Public Function SqlStr(ByVal Myung As String, Optional ByVal StrSize As Integer = 0) As String
        Dim i As Integer
        Dim StrTmp As String
        Dim tmpChar() As String

        ' The length rule matches GetStr: 0 or too large means the whole string, and a smaller
        ' value keeps only that many leading characters.
        If StrSize = 0 Or StrSize > Len(Myung) Then
            StrSize = Len(Myung)
        End If

        ReDim tmpChar(StrSize)
        StrTmp = ""
        For i = 1 To StrSize
            tmpChar(i) = Mid(Myung, i, 1)
            ' Each character is handled once, so the added backslashes are never escaped again.
            ' For example, "a'b\c" becomes "a\'b\\c", growing from 5 to 7 characters, and NUL
            ' characters are removed. This makes the text fit inside a single-quoted MySQL string
            ' literal.
            If Asc(tmpChar(i)) = 0 Then
                tmpChar(i) = ""
            ElseIf tmpChar(i) = "'" Then
                tmpChar(i) = "\'"
            ElseIf tmpChar(i) = "\" Then
                tmpChar(i) = "\\"
            End If
            StrTmp = StrTmp & tmpChar(i)
        Next

        SqlStr = StrTmp

    End Function

    '=----------------------------------------------=
    Public Function TableExist(ByRef tCon As MySqlConnection, ByRef DbDir As String, ByRef DBName As String, ByRef TbName As String, Optional ByRef CreateYn As Boolean = False) As Boolean

        Dim Dt As DataTable
        Dim tSql As String

        ' The method starts from False, so if DBEtc is neither "3" nor "4", no lookup runs and the
        ' table counts as missing.
        TableExist = False

        If WSREC.DBEtc = "3" Then
            TableExist = False
            ' DBName is ByRef, so an empty name passed by the caller comes back holding
            ' WSREC.DBDir.
            If DBName = "" Then
                DBName = WSREC.DBDir
            End If
            ' In LIKE, "_" and "%" act as wildcards. The InStr test therefore also requires the
            ' first returned name to occur inside TbName, ignoring case.
            tSql = " SHOW TABLES LIKE '" & SqlStr(TbName) & "'"
            Dt = My_SELECT(myCon, tSql, DBName)

            If Dt.Rows.Count > 0 Then
                If InStr(Trim(TbName), Dt.Rows(0).Item(0), vbTextCompare) > 0 Then
                    TableExist = True
                End If
            End If
            Dt = Nothing

        ElseIf WSREC.DBEtc = "4" Then

            ' This path looks for an exact match on schema and table name, and any returned row
            ' counts as existing.
            tSql = " SELECT * FROM INFORMATION_SCHEMA.tables "
            tSql = tSql & " WHERE table_schema = '" & SqlStr(DBName) & "' "
            tSql = tSql & " AND table_name = '" & SqlStr(TbName) & "' "
            Dt = My_SELECT(myCon, tSql, DBName)

            If Dt.Rows.Count = 0 Then
                TableExist = False
            Else
                TableExist = True
            End If
        End If

        ' When CreateYn is False, a missing table simply yields False and nothing is created.
        If TableExist = False Then
            If CreateYn = True Then
                ' The first exported type of pelnodexConnection.dll in the startup folder is
                ' created and TableCreate is called late-bound. The table is reported as existing
                ' once that call returns.
                Call Activator.CreateInstance(System.Reflection.Assembly.LoadFile(System.Windows.Forms.Application.StartupPath & "\pelnodexConnection.dll").GetExportedTypes()(0)).TableCreate(WSREC, tCon, DBName, TbName, DbDir)
                TableExist = True
            End If

        End If

    End Function
    '=---------------------------------------------
    Public Function msConLoad(ByRef tCon As SqlConnection, ByVal msIP As String, ByVal msDb As String, ByVal msID As String, ByVal msPass As String) As Boolean

        ' A fresh SqlConnection is handed to MSSQLConnection on the clsConnection class, which
        ' DllReflection resolves from the connection DLL.
        tCon = New SqlConnection
        Call pelnodexModCommon.modCommon.DllReflection("pelnodexConnection.dll", "clsConnection").MSSQLConnection(tCon, msIP, msDb, msID, msPass)

        msConLoad = True

        ' The result is True unless tCon is Nothing after the call. The connection's open state is
        ' not checked.
        If tCon Is Nothing Then
            msConLoad = False
        End If

    End Function
    '=---------------------------------------------
    Public Function NumericSeek(ByVal oldMsg As String) As String

        Dim i As Integer
        Dim newMsg As String
        newMsg = ""
        ' Only characters that IsNumeric accepts on their own are kept. For example, "A1-2B3"
        ' gives "123", and an empty input gives "".
        For i = 1 To Len(oldMsg)
            If IsNumeric(Mid(oldMsg, i, 1)) Then
                newMsg = newMsg & Mid(oldMsg, i, 1)
            End If
        Next i

        NumericSeek = newMsg

    End Function
    '=----------------------------------------------
    Public Sub ProgramExecute(ByVal Program As String)

        ' Process.Start launches Program through the shell, so it can be a file or a command.
        Process.Start(Program)

        ' This blocks the calling thread for as long as any process named IFinst27 is running. It
        ' returns at once if none is running at that moment, and it has no timeout.
        Do While (Process.GetProcessesByName("IFinst27").Length <> 0)

        Loop

    End Sub
    '=---------------------------------------------
    Public Sub SetupSave(ByVal Kwamok As String, ByVal suNo As String, ByVal Value As String)

        ' This updates the setup row identified by su_kwamok and su_no. If no row matches, nothing
        ' changes, because no row is inserted.
        Dim SqlS As String
        SqlS = " UPDATE setup SET "
        SqlS = SqlS & vbCrLf & " su_value = '" & SqlStr(Value) & "' "
        SqlS = SqlS & vbCrLf & " WHERE su_kwamok = '" & SqlStr(Kwamok) & "' "
        SqlS = SqlS & vbCrLf & " AND su_no = '" & SqlStr(suNo) & "' "
        My_EXECUTE(myCon, SqlS)
    End Sub
    '=---------------------------------------------------------
    Public Function ProcessExist(ByVal sExe As String, Optional ByVal killTrue As Boolean = False) As Boolean
        Dim objWMI
        Dim colProcess
        Dim Q As String
        ' WMI is reached late-bound, and the query is WQL, not SQL, even though it is escaped with
        ' SqlStr.
        objWMI = GetObject("winmgmts:")

        ' The process name must match exactly, including the extension, such as "notepad.exe".
        Q = " SELECT * FROM win32_process "
        Q = Q & " WHERE name = '" & SqlStr(sExe) & "' "

        colProcess = objWMI.ExecQuery(Q)
        If colProcess.Count > 0 Then
            ProcessExist = True

            ' Every matching process is terminated, and the result stays True because it reflects
            ' what existed before the kill.
            If killTrue Then
                For Each objProcess As Object In colProcess
                    objProcess.Terminate()
                Next
            End If

        Else
            ProcessExist = False
        End If
        colProcess = Nothing

    End Function
    '=---------------------------------------------------------
    Public Function KillPID(ByVal PID As Long)
        Dim hProcess
        Dim tr
        On Error Resume Next

        ' A PID of 0 returns immediately without opening anything.
        If PID = 0 Then
            Exit Function
        End If
        ' Because of On Error Resume Next, a failed open or terminate, for example when access is
        ' denied or the process has already exited, passes without an error reaching the caller.
        hProcess = OpenProcess(PROCESS_TERMINATE, 0, PID)
        tr = TerminateProcess(hProcess, 0)
        tr = CloseHandle(hProcess)

        ' The method pauses 100 ms before returning to the caller.
        Sleep(100)
        On Error GoTo 0
    End Function

    '=------------------------------------------
    Public Function ServerTimeSeek() As String
        Dim tSql As String
        Dim tDt As DataTable

        ' MySQL's DATE_FORMAT returns the server clock as 14 digits in year, month, day, hour,
        ' minute, second order.
        tSql = " SELECT DATE_FORMAT(now(),'%Y%m%d%H%i%s') AS nowtime "
        tDt = My_SELECT(myCon, tSql)
        If tDt.Rows.Count > 0 Then
            ' The column was aliased nowtime but is read as "nowTime". DataRow lookup by name
            ' falls back to a case-insensitive match, so this still resolves.
            ServerTimeSeek = Trim(tDt.Rows(0)("nowTime") & "")
        Else
            ' If no row comes back, the local clock is formatted in the same 14-digit layout.
            ServerTimeSeek = Format(Now(), "yyyyMMddHHmmss")
        End If

        tDt = Nothing

    End Function

    '=------------------------------------------
    Public Function stationSeek(ByVal Station As String, Optional ByVal ostationSql As String = "") As String
        Dim tSql As String
        Dim tDt As DataTable


        ' This selects the bsbase rows with bsb_index '2' for the given station, sorted by ward so
        ' the list order is stable.
        tSql = " SELECT * FROM bsbase "
        tSql = tSql & " WHERE bsb_index = '2' "
        tSql = tSql & " AND bsb_station = '" & SqlStr(Station) & "' "
        tSql = tSql & " ORDER BY bsb_ward ASC "

        tDt = My_SELECT(myCon, tSql)

        If tDt.Rows.Count < 0 Then
            tDt = Nothing
            stationSeek = ""
            Exit Function
        End If
        Dim wardList As String
        wardList = ""
        ' A non-blank ostationSql seeds the list, and the station's wards are appended after it.
        If Trim(ostationSql) <> "" Then
            wardList = ostationSql
        End If

        ' This builds a comma-separated list of quoted wards, in the form an SQL IN list takes.
        ' For example, seed "'X'" plus wards A and B gives "'X', 'A', 'B'". No seed and no rows
        ' gives "".
        For Each tRow As DataRow In tDt.Rows
            If Trim(wardList) = "" Then
                wardList = "'" & Trim(tRow("bsb_ward") & "") & "'"
            Else
                wardList = wardList & ", '" & Trim(tRow("bsb_ward") & "") & "'"
            End If
        Next

        tDt = Nothing

        stationSeek = wardList

    End Function

    '=------------------------------------------
    Public Function timePerTimeSeek(ByVal appPath As String, ByVal iniName As String, ByVal iniSec As String, ByVal iniCode As String, ByVal perTimes As Long, Optional ByVal timesInterval As String = "") As Boolean
        Dim oldTimeS, tempTimeS As String

        ' A blank or unrecognized interval code falls back to "h", which means hours.
        timesInterval = Trim(timesInterval)
        Select Case timesInterval
            Case "yyyy", "q", "m", "d", "y", "w", "ww", "h", "n", "s"
            Case Else
                timesInterval = "h"
        End Select

        ' The last recorded time is read from the ini file. If it is missing or not a date, the
        ' method returns True, so the task counts as due.
        oldTimeS = IniFile_Read(appPath & "\" & iniName, iniSec, iniCode)
        If Not IsDate(oldTimeS) Then
            Return True
        Else
            ' The due time is the stored time plus perTimes intervals. For example, a stored
            ' 10:00:00 with perTimes 2 and "h" gives 12:00:00 on the same day.
            tempTimeS = Format(DateAdd(timesInterval, perTimes, oldTimeS), "yyyy-MM-dd HH:mm:ss")
            ' The 14-digit server time is shaped by the mask into the same yyyy-MM-dd HH:mm:ss
            ' layout, so comparing the strings orders them by time. The method returns False
            ' before the due time and True once it is reached.
            If Trim(Format(Val(ServerTimeSeek()), "0000-00-00 00:00:00")) < Trim(tempTimeS) Then
                Return False
            Else
                Return True
            End If
        End If

    End Function

    '=------------------------------------------
    Public Function serverSetupUpdate(ByVal suKwamok As String, ByVal suNo As String, ByVal suValue As String) As Boolean
        Dim tSql As String

        ' This runs the same UPDATE as SetupSave, with values escaped through SqlStr.
        tSql = " UPDATE setup SET "
        tSql = tSql & vbCrLf & " su_value = '" & SqlStr(suValue) & "' "
        tSql = tSql & vbCrLf & " WHERE su_kwamok = '" & SqlStr(suKwamok) & "' "
        tSql = tSql & vbCrLf & " AND su_no = '" & SqlStr(suNo) & "' "
        My_EXECUTE(myCon, tSql)

    End Function
    '=----------------------------------------------=
    Public Function FormActing(ByVal FormName As String, Optional ByVal Acting As Boolean = True) As Boolean
        Dim oForm As System.Windows.Forms.Form

        ' OpenForms is indexed by the form's Name and gives Nothing when no open form has that
        ' name.
        oForm = System.Windows.Forms.Application.OpenForms(FormName)
        If oForm Is Nothing Then
            FormActing = False
            Exit Function
        End If

        ' With Acting set, a minimized or maximized form is restored to Normal and then brought to
        ' the front. Either way, the result only reports whether the form is open.
        If Acting Then
            oForm.WindowState = System.Windows.Forms.FormWindowState.Normal
            oForm.Activate()
        End If

        FormActing = True

    End Function
    '=------------------------------------------------------------------
    Public Sub updateLogAdd(ByVal rText As Object, ByVal updateLogFile As String, ByVal logIndex As Integer, ByVal nMessage As String)

        Dim logLine, mlog As String

        logLine = ""
        ' Errors are ignored from here through the save, so a failed write to updateLogFile is not
        ' reported.
        On Error Resume Next
        ' Only logIndex 0 or 1 produce a prefixed, timestamped line. Any other value leaves
        ' logLine empty, so only a blank line is appended.
        Select Case logIndex
            Case 0
                '' Sending
                logLine = "Sending   : " & "[" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "] = > " & nMessage
            Case 1
                '' Recieving
                logLine = "Recieving : " & "[" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "] = > " & nMessage
        End Select

        ' rText is late-bound and must offer Text and SaveFile. The whole text is written out on
        ' every call, as plain text.
        rText.Text = Trim(rText.Text) & vbNewLine & logLine
        Call rText.SaveFile(updateLogFile, RichTextBoxStreamType.PlainText)
        On Error GoTo 0

    End Sub
    '=------------------------------------------------------------------
    Public Sub makeLogDirectory(ByVal baseDir As String, ByVal Yy As String)

        Dim updateDir, logDir, logMdir, zipDir As String

        ' A trailing backslash is added so the subfolder paths below join correctly.
        If Right(baseDir, 1) <> "\" Then
            baseDir = baseDir & "\"
        End If

        '' 업데이트 로그 ,설정
        updateDir = baseDir & "update\"
        If Dir(updateDir, vbDirectory) = "" Then
            MkDir(updateDir)
        End If

        '' 업데이트 zip 파일 이동
        zipDir = updateDir & "zip\"
        If Dir(zipDir, vbDirectory) = "" Then
            MkDir(zipDir)
        End If
        '' 업데이트 년 
        logDir = updateDir & "log\"
        If Dir(logDir, vbDirectory) = "" Then
            MkDir(logDir)
        End If
        '' 업데이트 년월 log file 
        logMdir = logDir & Yy & "\"
        If Dir(logMdir, vbDirectory) = "" Then
            MkDir(logMdir)
        End If

    End Sub
    '=------------------------------------------------------------------
    Public userPart(2) As String
    '=------------------------------------
    Public Structure updatePacketRecord
        ''' <summary>
        ''' STX and ETX frame the packet with Chr(2) and Chr(3). Length holds the character count of
        ''' Message as set by updatePacketMaking.
        ''' </summary>
        Dim STX As String
        Dim Type As String
        Dim Length As Long
        Dim Message As String
        Dim sendComputer As String
        Dim sendIP As String
        Dim sendPort As String
        Dim ETX As String
    End Structure
    '=------------------------------------
    Public Sub upRecordClear(ByVal upR As updatePacketRecord)

        ' The record gets the framing characters Chr(2) and Chr(3), with the count set to zero and
        ' the text fields blanked.
        upR.STX = Chr(2)
        upR.Type = ""
        upR.Length = 0
        upR.Message = ""
        upR.sendComputer = ""
        upR.sendIP = ""
        upR.sendPort = ""
        upR.ETX = Chr(3)

    End Sub
    '=------------------------------------
    Public Function updatePacketToType(revPacket As String) As updatePacketRecord
        Dim upR As updatePacketRecord

        Dim tStr() As String

        upR = Nothing
        upRecordClear(upR)

        ' A bar inside Message or a sender field splits into extra pieces and changes the field
        ' count.
        tStr = Split(revPacket, "|")

        ' Exactly eight fields are required, meaning UBound is 7. Otherwise Exit Function returns
        ' the default record, with Nothing strings and Length 0.
        If UBound(tStr) <> 7 Then
           Exit Function
        End If

        upR.STX = tStr(0)
        upR.Type = tStr(1)
        upR.Length = 0

        ' A non-numeric length field leaves Length at 0. Length is not checked against the actual
        ' Message length.
        If IsNumeric(tStr(2)) Then
            upR.Length = CLng(tStr(2))
        End If

        upR.Message = tStr(3)
        upR.sendComputer = tStr(4)
        upR.sendIP = tStr(5)
        upR.sendPort = tStr(6)
        upR.ETX = tStr(7)

        updatePacketToType = upR

    End Function
    '=------------------------------------
    Public Function updatePacketToString(upR As updatePacketRecord) As String

        ' This reverses updatePacketToType. For example, Type "V" and Message "abc" with blank
        ' sender fields give STX, "V", "3", "abc", three empty fields and ETX, joined by seven
        ' bars into eight fields.
        updatePacketToString = upR.STX & "|" & upR.Type & "|" & upR.Length & "|" & upR.Message & "|" & upR.sendComputer & "|" & upR.sendIP & "|" & upR.sendPort & "|" & upR.ETX

    End Function
    '=------------------------------------
    Public Function updatePacketMaking(ByVal upType As String, ByVal upMessage As String, Optional ByVal sendComputer As String = "", Optional ByVal sendIP As String = "", _
                                       Optional ByVal sendPort As String = "") As updatePacketRecord
        Dim upR As updatePacketRecord

        upRecordClear(upR)

        upR.STX = Chr(2)

        upR.Type = upType
        ' Len counts characters, not bytes, so a Korean message of 5 characters gets Length 5.
        upR.Length = Len(upMessage)
        upR.Message = upMessage
        upR.sendComputer = sendComputer
        upR.sendIP = sendIP
        upR.sendPort = sendPort

        upR.ETX = Chr(3)

        updatePacketMaking = upR

    End Function

End Module
