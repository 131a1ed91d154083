' Keeps a per-institution client settings file (suClient.ini) in the MySQL suclient table: it
' uploads the local file encrypted, checks an institution code against customer and A/S contract
' data, and writes the matching settings back to disk. InstitutionCode is the shared state, and
' LoadYoyangKiho or LoadYoyangKihoFromInstall must set it before the save, exists or download
' calls can find rows. Outcomes reach the UI through PropertyChanged, with a status word in the
' property name. Every query runs through My_SELECT or My_EXECUTE on the constructor's connection,
' with text escaped by SqlStr and su_text encrypted or decrypted inside MySQL.
Imports MySql.Data.MySqlClient
Imports pelnodexModels
Imports System.IO
Imports System.ComponentModel
Imports pelnodexModCommon.modCommon


Public Class SuClientDownLoadViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with a sender chosen by the caller; this class uses the sender to
    ''' carry data and the property name as a status word, not as a real property.
    ''' </summary>
    Private Sub OnPropertyChanged(s As Object, propertyName As String)
        RaiseEvent PropertyChanged(s, New PropertyChangedEventArgs(propertyName))
    End Sub


    ''' <summary>
    ''' Empty until a load method sets it; a failed LoadYoyangKihoFromInstall sets it back to
    ''' Nothing, and GetIniText then returns Nothing.
    ''' </summary>
    Public InstitutionCode As String
    Public isReInstall As Boolean

    Private ReadOnly svCon As MySqlConnection
    ''' <summary>
    ''' Used by both Encrypt and Decrypt; rows written under one key can only be read back with that
    ''' same key.
    ''' </summary>
    Private Const encKey As String = "<AES_KEY>"

    Public Sub New(svCon As MySqlConnection)
        Me.svCon = svCon
    End Sub

    Private Function SqlStr(Myung As String, Optional StrSize As Integer = 0) As String
        If Myung Is Nothing Then Return Nothing
        ' Backslashes are doubled before quotes are escaped so the added escape backslashes are
        ' not doubled again; NUL characters are dropped, and Nothing stays Nothing, which
        ' interpolates as an empty string.
        Return Myung.Replace("\", "\\").Replace("'", "\'").Replace(vbNullChar, "")
    End Function

    ''' <summary>
    ''' Looks for an encrypted row under this machine's own name, not a name passed in, so the
    ''' institution-wide row stored with an empty computer name never matches.
    ''' </summary>
    Public Function SuClientExistsInServerWithComputerName() As Boolean
        Dim sql As String = $"
SELECT 1 FROM suclient 
WHERE su_yoyangkiho = '{SqlStr(InstitutionCode)}'
AND su_computer = '{SqlStr(My.Computer.Name)}'
AND su_encrypt = '1' "
        Dim dt = My_SELECT(svCon, sql, "cpm")

        Dim result = dt.Rows.Count > 0
        dt.Dispose()
        Return result
    End Function

    Public Sub SuClientSaveToServer(Optional computerName As String = Nothing)
        Dim iniPath = Path.Combine(Application.StartupPath, "suClient.ini")
        If Not File.Exists(iniPath) Then
            MsgBox("suClient파일 경로를 찾을 수 없습니다.!!")
            Return
        End If

        ' Code page 949 is the same encoding DownLoadSuClient uses when writing the file back.
        Dim Reader = New StreamReader(iniPath, System.Text.Encoding.GetEncoding(949))
        Dim iniText = Reader.ReadToEnd()

        Reader.Close()
        Reader.Dispose()

        ' A Nothing computerName reaches the SQL as an empty string, which stores the
        ' institution-wide row that GetIniText falls back to; REPLACE overwrites any existing row
        ' that collides on a unique key.
        Dim sql As String = $"
REPLACE suclient SET
  su_yoyangkiho = '{SqlStr(InstitutionCode)}'
, su_computer = '{SqlStr(computerName)}'
, su_text = {Encrypt(SqlStr(iniText))}
, su_encrypt = '1' "
        My_EXECUTE(svCon, sql, "cpm")

        ' Closes and disposes the connection every other query method here uses, so this has to be
        ' the last database call on the instance.
        svCon.Close()
        svCon.Dispose()
    End Sub

    Public Sub InstallCheck()
        Dim afterSetup = clientSetupRead("0002", "05")
        ' Only the value "4" in section 0002, key 05 counts as a reinstall; any other value,
        ' including empty, counts as a basic install.
        isReInstall = afterSetup = "4"

        If isReInstall Then
            OnPropertyChanged(Nothing, "재설치")
        Else
            OnPropertyChanged(Nothing, "기본설치")
        End If
    End Sub

    Public Sub LoadYoyangKiho(yoyangKiho As String)
        InstitutionCode = yoyangKiho
    End Sub

    Public Sub LoadYoyangKihoFromInstall(yoyangKiho As String)
        Dim result = True
        Dim sql As String = $"
SELECT curdate() AS cdate, cs_myung, cs_fymd, cs_lymd, cs_jungji, cs_etc15, asa_startymd, asa_endymd FROM cpm.cs, cpm.asa 
WHERE cs_gubun = '001' 
AND cs_code = asa_code 
AND cs_code = '{SqlStr(yoyangKiho)}' 
ORDER BY asa_startymd DESC "
        Dim dt = My_SELECT(svCon, sql, "cpm")

        Dim svMyung As String = Nothing
        If dt.Rows.Count = 0 Then
            dt.Dispose()
            MsgBox("해당 요양기관기호는 샘플시스템(주) 고객리스트에 등록되어있지 않습니다.!!")
            result = False
        Else
            Dim dr As DataRow = dt.Rows(0)

            ' Turns an eight-digit yyyyMMdd string into a Date by formatting it as 0000-00-00;
            ' empty or invalid input gives DateTime.MinValue.
            Dim defaultYmd2DateType As Func(Of String, DateTime) =
                    Function(ymd As String) As Date
                        Dim dateString As String = Format(Val(ymd), "0000-00-00")
                        If Not IsDate(dateString) Then Return DateTime.MinValue
                        Return dateString
                    End Function

            svMyung = Trim(dr!cs_myung & "")
            Dim svCurYmd As String = Replace(Trim(dr!CDate & ""), "-", "")
            Dim svJungji As String = Trim(dr!cs_jungji & "")

            Dim callRequested As Boolean = (Trim(dr!cs_etc15 & "") = "1") '콜센터에서 전산실 전화 요망 체크

            Dim svSDate As String = Trim(dr!asa_startymd & "") '장비 A/S 가입기간
            Dim svEDate As String = Trim(dr!asa_endymd & "")
            Dim SdateType As DateTime = defaultYmd2DateType(svSDate)

            ' With no A/S end date, the end is one year after the start; for example, a start of
            ' the 15th of some month gives the 15th of that month a year later.
            If svEDate = "" Then
                svEDate = SdateType.AddYears(1).ToString("yyyyMMdd")
            End If
            Dim svLymd = Trim(dr!cs_lymd & "")
            If svLymd <> "" Then
                ' yyyyMMdd strings of equal length compare in date order, so the earlier of the
                ' contract end and cs_lymd wins.
                If svLymd < svEDate Then svEDate = svLymd
            End If
            Dim EDateType As DateTime = defaultYmd2DateType(svEDate)

            Dim svBDate As String = EDateType.AddMonths(-1).ToString("yyyyMMdd")
            Dim svStaMonth1 As String = EDateType.AddMonths(1).ToString("yyyyMMdd")
            dt.Dispose()

            ' The three checks below run independently, so one lookup can show several messages;
            ' any one of them makes the result fail.
            If callRequested Then
                MsgBox("프로그램 설치에 실패하였습니다." & vbCrLf & " 담당자와 통화하시길 바랍니다.")
                result = False
            End If

            If svCurYmd > svJungji And svJungji <> "" Then
                MsgBox("고객님은 현재 사용중지 되어있습니다.!!" & vbCrLf & " 샘플시스템(주)로 연락바랍니다.!!" & vbCrLf & " 대 표 번 호 : ☎ 1500-0000 ")
                result = False
            End If

            ' Upgrades are refused once today is past the end date plus one month; an end on the
            ' 10th allows installs through the 10th of the next month.
            If svCurYmd > svStaMonth1 Then
                MsgBox($" A/S계약이 만료된지 한달이 지났습니다.!!{vbCrLf} 더이상 업그레이드 할수없습니다.!!{vbCrLf} 샘플시스템(주)로 연락바랍니다.!!{vbCrLf} 대 표 번 호 : ☎ 1500-0000 ")
                result = False
            End If
        End If

        If result Then
            InstitutionCode = yoyangKiho
            ' On success the customer name is sent as the event sender, and "성공" or "실패" is the
            ' property name the listener checks.
            OnPropertyChanged(svMyung, "성공")
        Else
            InstitutionCode = Nothing
            OnPropertyChanged(Nothing, "실패")
        End If
    End Sub

    Private Function GetIniText(computerName As String, ByRef suDown As eSuClientDownLoad) As String
        If InstitutionCode = Nothing Then
            Return Nothing
        End If

        Dim downRow As DataRow = Nothing

        ' Decrypt aliases the decrypted value back to su_text, so the row is read by its original
        ' column name below.
        Dim sql As String = $"
SELECT su_computer, {Decrypt("su_text")} FROM suclient
WHERE su_yoyangkiho = '{SqlStr(InstitutionCode)}' 
AND su_encrypt = '1' "
        Dim dt = My_SELECT(svCon, sql, "cpm")

        ' When no rows come back, suDown keeps whatever value the caller passed in.
        If dt.Rows.Count > 0 Then
            Dim dr() As DataRow = dt.Select($"su_computer = '{SqlStr(computerName)}'")
            If dr.Count > 0 Then
                ' A blank or Nothing name matches the institution-wide row and is reported as All;
                ' a real name that matches is reported as Computer.
                suDown = If(computerName?.Trim = "", eSuClientDownLoad.All, eSuClientDownLoad.Computer)
                downRow = dr(0)
            Else
                ' Falls back to the institution-wide row stored with an empty computer name; when
                ' there is neither kind of row the result is Default with no text.
                dr = dt.Select($"su_computer = ''")
                If dr.Count = 0 Then
                    suDown = eSuClientDownLoad.Default
                Else
                    suDown = eSuClientDownLoad.All
                    downRow = dr(0)
                End If
            End If
        End If
        dt.Dispose()

        Return downRow?.Item("su_text")
    End Function

    Public Function GetLastVersion() As String
        Dim version = ""
        Dim Sql As String = " SELECT MAX(ef_version) FROM eclickfiles "
        Dim dt = My_SELECT(svCon, Sql, "cpm")
        ' MAX works on the version text, so the result is the highest version in string order; no
        ' rows or an empty value gives the built-in starting version.
        If dt.Rows.Count > 0 Then version = Trim(dt.Rows(0)(0) & "")
        If Trim(version) = "" Then
            version = "V00020001"
        End If
        dt.Dispose() : dt = Nothing
        Return version
    End Function

    Private Sub RemoveLinesIniText(ByRef iniText As String)
        ' Empty lines are dropped, so a rewritten file has no blank lines and no trailing line
        ' break.
        Dim textLines = iniText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
        Dim findHeaderIndex As Func(Of String, Integer) =
                Function(headerText As String) As Integer
                    Return textLines.IndexOf(headerText)
                End Function
        Dim findNextSectionIndex As Func(Of Integer, Integer) =
                Function(headerIndex As Integer) As Integer
                    For i = headerIndex + 1 To textLines.Count - 1
                        If textLines(i).StartsWith("[") Then Return i
                    Next
                    Return -1
                End Function

        ' Only an exact line match counts as the header; when it is missing, the text is returned
        ' unchanged.
        Dim setupIndex = findHeaderIndex("[설치프로그램]")
        If setupIndex = -1 Then Return

        Dim nextIndex As Integer = findNextSectionIndex(setupIndex)

        ' For lines [A], a=1, [설치프로그램], x=1, [B], b=2, setupIndex is 2 and nextIndex is 4, which
        ' keeps [A], a=1, [B], b=2; when no section follows, everything from the header on is
        ' dropped.
        If (textLines.Count - nextIndex) > 0 Then
            Dim keptLines As New List(Of String)
            keptLines.AddRange(textLines.Take(setupIndex).ToList())
            If nextIndex > -1 Then
                keptLines.AddRange(textLines.GetRange(nextIndex, textLines.Count - nextIndex))
            End If
            iniText = String.Join(vbCrLf, keptLines)
        End If
    End Sub

    Public Function DownLoadSuClient(iniFilePath As String, computerName As String, Optional clientVersion As String = Nothing, Optional isNewInstall As Boolean = False) As Boolean
        If clientVersion = Nothing Then
            clientVersion = Me.GetLastVersion
        End If

        Dim downType As eSuClientDownLoad = eSuClientDownLoad.Default
        ' downType starts as Default so the label stays correct when GetIniText finds no rows or
        ' no institution is loaded.
        Dim downIni = GetIniText(computerName, downType)
        If downIni = Nothing Then
            downIni = Me.GetDefaultSuClientText()
        End If

        Dim message4Down As String = Nothing
        Select Case downType
            Case eSuClientDownLoad.All
                message4Down = "【전체 설정】"
            Case eSuClientDownLoad.Computer
                message4Down = "【컴퓨터 설정】"
            Case eSuClientDownLoad.Default
                message4Down = "【기본 설정】"
        End Select

        Dim message As String
        If File.Exists(iniFilePath) Then
            message = $"Suclient.ini파일이 존재합니다.{vbCrLf}{message4Down}으로 덮어씌우겠습니까? "
        Else
            message = $"Suclient.ini{message4Down}이 존재합니다. 생성하시겠습니까?"
        End If

        ' The installer section is removed before the user confirms, so the text that is written
        ' matches the choice they were shown.
        If isNewInstall Then
            RemoveLinesIniText(downIni)
        End If

        If MsgBox(message, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return False


        Try
            ' Append is False, so the file is fully replaced; it is closed before IniFile_Write so
            ' key 150 is written on top of the new content.
            Dim iniFile = New StreamWriter(iniFilePath, False, System.Text.Encoding.GetEncoding(949))
            iniFile.Write(downIni)
            iniFile.Close()
            iniFile.Dispose()
            ' Key 150 records the client version; when none was passed in, this is the latest
            ' server version.
            IniFile_Write(iniFilePath, "0002", "150", clientVersion)
        Catch
            MsgBox("파일 저장에 실패했습니다.!!")
            Return False
        End Try
        Return True
    End Function

    Private Function GetDefaultSuClientText() As String
        ' A literal settings template with a single [0002] section, used when the server has no
        ' stored text for the institution; key 150 is left blank for DownLoadSuClient to fill in.
        Return "[0002]
01=C:\eClick\Data
02=localhost
03=D:\eBackup
04=CS2002
05=4
06=203.0.113.10
07=appuser
08=<DB_PASSWORD>
09=C:\CS2002\UPDATE\
10=Y,02,
11=Y,B,1,
12=Y,B,1,
13=
14=N
15=C:\CS2002\PHOTO\
16=
17=Y,2,,
18=Y,2,,
19=N,Y
20=비강.JPG
21=C:\CS2002\CHARTIMAGE\
22=N,Y,Y,Y,Y,Y,Y,Y,Y,N,N, ,
23=
24=N,N,N
25=N,   
26=1
27=C:\CAPTURE\
28=SONO
29=C:\CS2002\IMAGEDATA\
30= ,
31=
32=
33=
34=N
35=N, ,
36=N,N,
37=
38=N
39=N, ,,
40=
41=N,3,
42=N,1,
43=N, ,
44=N,1,
45=N, ,
46=1,
47=1,
48=2,
49=2,
50=2,
51=2,
52=1,
53= ,
54= ,
55= ,
56=1,
57=1,
58= ,
59= ,
60= ,
61=
62= ,
63= ,
64=1,
65=1,
66= ,
67= ,
68=N,,N
69=
70=
71=N,2,,
72=N,2,,
73=N,2,,
74=N, ,,
75=N, ,,
76=   
77=
78=Y
79=N
80=
81=N,N,, ,
82=N,1, ,
83=N,N,0210000001,N,N,,
84=N,   
85=
86=
87=N
88=
89=N,N
90=N
91=
92=
93= ,
94=N, , ,,
95=
96= ,
97=Y
98=   
99=N, ,N, ,,
100=
101=
102=
103=
104=
105=
106=3106
107=
108=
109=
110=N
111=
112=
113= ,
114= ,
115= ,
116= ,
117= ,
118=
119= ,
120= , ,
150=
121= ,
122=N, ,,
123=N,N,N,N,N,N,N,N,N, ,
124=N
125=N, , ,
126=N
127=N
128=N
129=   
130=
131= ,
132= ,
133= ,
134= ,
135= ,
136= ,
137= ,
138= ,
139=
140=N
141=N
142=
143=
144=
145=
146=
147=
148=
149=
151=
152=
153=
154=
155=
156=
157=
158=
159=
160=
161=
162=
163=
164=
165=
166=
167=
168=
169=
170=
171=
172=
173=
174=
175=
176=
177=
178=
179=
180=
181=
182=
183=
184=
185=
186=
187=
188=
189=
190=
191=
192=
193=
194=
195=
196=
197=
198=
199=
200=
201=
202=
203=
204=
205=
206=
207=
208=
209=
210=
211=
212=
213=
214=
215=
216=
217=
218=
219=
220=
221=
222=
223=
224=
225=
226=
227=
228=
229=
230=
231=
232=
233=
234=
235=
236=
237=
238=
239=
240=
241=
242=
243=
244=
245=
246=
247=
248=
249=
250= "
    End Function

    Public Shared Function Encrypt(text As String) As String
        ' Returns a SQL expression, not an encrypted value; MySQL does the encryption and stores
        ' the result as hex, and the text goes between single quotes, so callers must pass it
        ' already escaped.
        Return $"HEX(AES_ENCRYPT('{text}', '{encKey}'))"
    End Function

    Public Shared Function Decrypt(columnName As String) As String
        ' Returns a select-list fragment that decrypts the hex column in MySQL and aliases the
        ' result back to the column name.
        Return $"CAST(AES_DECRYPT(UNHEX({columnName}), '{encKey}') AS CHAR) AS {columnName}"
    End Function
End Class
