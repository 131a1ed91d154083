Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports pelnodexModels.Cs2002
Imports pelnodexModCommon
Imports pelnodexVarSetup

''' <summary>
''' Run dispatches on this upper-cased copy of Setup19, so a lower-case setting still reaches its
''' handler. The null-conditional call gives Nothing when Setup19 is Nothing, and Nothing matches no
''' Case in Run. Several report methods below test Trim(WSREC.Setup19) directly, so their own branch
''' tests compare the raw, case-sensitive setting.
''' </summary>
Public Class PacsReportManagement
    Private ReadOnly Property PacsGubun As String
        Get
            Return WSREC.Setup19?.ToUpper()
        End Get
    End Property

    ''' <summary>
    ''' Returns the value with MySQL string-literal special characters escaped by
    ''' MySqlHelper.EscapeString. The result only has meaning inside single quotes in the SQL text,
    ''' which is how every caller here uses it. Nothing comes back as an empty string instead of
    ''' raising, so optional report fields can be passed straight in.
    ''' </summary>
    Private Shared Function EscapeSql(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return Global.MySql.Data.MySqlClient.MySqlHelper.EscapeString(value)
    End Function
    ''' <summary>
    ''' Looks up the gd09 master record of one visit, identified by Saup, Weibgu, Chart, Yuhyung,
    ''' Jinchal and Ymd together. gdAuto is written on both paths, 0 when no row is found. PacsSave
    ''' relies on this in two ways: it calls this once to test whether a master exists, and again
    ''' right after inserting one to read back the new row's gd_auto.
    ''' </summary>
    Private Function GdExist(ByRef gdAuto As Double, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String, ByVal Yuhyung As String _
                    , ByVal Jinchal As String, ByVal Ymd As String) As Boolean
        Dim SqlCmd As String = " SELECT gd_auto FROM gd09 "
        SqlCmd &= vbLf & " WHERE gd_saup = '" & Saup & "' "
        SqlCmd &= vbLf & " AND gd_weibgu = '" & Weibgu & "' "
        SqlCmd &= vbLf & " AND gd_chart = '" & Chart & "' "
        SqlCmd &= vbLf & " AND gd_yuhyung = '" & Yuhyung & "' "
        SqlCmd &= vbLf & " AND gd_jinchal = '" & Jinchal & "' "
        SqlCmd &= vbLf & " AND gd_ymd = '" & Ymd & "' "
        ' Rows with gd_dc '1' are skipped, so a cancelled master counts as absent and PacsSave
        ' will write a fresh one.
        SqlCmd &= vbLf & " AND gd_dc <> '1' "
        ' The Using block disposes the table even though the function returns from inside it; the
        ' row count is read before disposal.
        Using gd As DataTable = My_SELECT(myCon, SqlCmd, "")
            If gd.Rows.Count = 0 Then
                gdAuto = 0
            Else
                ' With no ORDER BY, several live rows for the same key yield whichever row the
                ' server returns first; the value is converted to Double implicitly under Option
                ' Strict Off.
                gdAuto = gd.Rows(0)("gd_auto")
            End If

            Return (gd.Rows.Count > 0)
        End Using
    End Function

    ''' <summary>
    ''' Resolves the reading doctor and copies doctor_meonheo, doctor_name and doctor_code of the
    ''' chosen doctor row into BR.Menheo, BR.DocName and BR.PandokJinchal. The search uses a name
    ''' when only a name was given; otherwise it uses a code, which falls back to Ak.Jinchal when
    ''' PandokJinchal is blank. Only doctor rows valid on Ak.StudyDate qualify. At most two attempts
    ''' are made, and the second always searches Ak.Jinchal as a code. PacsSave calls this before
    ''' writing breport, so the resolved values end up in bre_pandokjinchal, bre_meonheo and
    ''' bre_docname.
    ''' </summary>
    Private Sub DocQuery(ByVal Ak As AccessKey, ByRef BR As BReportData)
        ' 판독 의사코드, 이름 설정. 판독의코드가 없을 경우 접수의코드
        Dim nNext As Boolean = True 'Error Next Check용
        Dim SqlCmd As String
        Dim doctorTbl As DataTable

        ' jinChk True makes the query match doctor_code = chkJin exactly; False gives a non-blank
        ' BR.DocName priority and otherwise still matches the code.
        Dim jinChk As Boolean = True
        Dim chkJin As String

        '2022.06.28 판독의 우선조회 추가
        'IF 판독의 있는 경우
        If Trim(BR.PandokJinchal) = "" AndAlso Trim(BR.DocName) <> "" Then
            '판독의 이름으로 조회
            chkJin = EscapeSql(BR.DocName)
            ' In name-only mode chkJin holds the escaped name, but the loop reads BR.DocName
            ' itself; chkJin only matters again after the retry replaces it with Ak.Jinchal.
            jinChk = False
        Else
            '판독의 없는 경우 접수의 사용함
            'IF 판독의 공백인 경우 접수의로 변환
            If Trim(BR.PandokJinchal) = "" Then
                ' BR is ByRef, so this fallback to the visit's ak_jinchal stays in
                ' BR.PandokJinchal even if no doctor row is found afterwards.
                BR.PandokJinchal = Ak.Jinchal
            End If
            '판독의 코드로 조회(EX:67)
            chkJin = EscapeSql(BR.PandokJinchal)

            ' An exact code search is kept only for a numeric code of exactly two characters: "67"
            ' keeps jinChk True, while "7" (length 1), "123" (length 3) or "A1" (not numeric) turn
            ' it off. When it is off, a non-blank BR.DocName is searched instead. With a blank
            ' name the loop still matches doctor_code = chkJin, so this test only decides whether
            ' a name takes priority over the code.
            If Not IsNumeric(BR.PandokJinchal) Then
                jinChk = False
            ElseIf Len(BR.PandokJinchal) <> 2 Then
                jinChk = False
            End If
        End If

        ' Runs once when the first query finds a doctor and twice otherwise; every path leaves
        ' through Exit Do or Exit Sub.
        Do
            SqlCmd = " 
      SELECT * FROM doctor
      WHERE 1=1 "
            If jinChk Then
                SqlCmd &= String.Format(" 
      AND doctor_code = '{0}' ", chkJin)
            Else
                If Trim(BR.DocName) <> "" Then
                    SqlCmd &= String.Format(" 
        AND doctor_name = '{0}' ", EscapeSql(BR.DocName))
                Else
                    SqlCmd &= String.Format(" 
        AND doctor_code = '{0}' ", chkJin)
                End If
            End If
            ' Validity window on the study date. The values are compared as strings, so both sides
            ' must use the same yyyyMMdd form. A doctor qualifies when doctor_ymd is on or before
            ' the study date and doctor_jungji is either empty or on or after that date; the end
            ' date is inclusive, unlike jinchalCodeSeekFromName. The ORDER BY makes the lowest
            ' doctor_code win, and within one code the newest doctor_ymd.
            SqlCmd &= " 
      AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ak.StudyDate & "' ) 
      OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ak.StudyDate & "' AND doctor_jungji >= '" & Ak.StudyDate & "' )) 
      ORDER BY doctor_code ASC, doctor_ymd DESC "
            doctorTbl = My_SELECT(myCon, SqlCmd, "")
            ' On the first empty result the search switches to an exact doctor_code match on
            ' Ak.Jinchal, whatever its format; the second empty result gives up.
            If doctorTbl.Rows.Count < 1 Then
                ' 판독의코드가 없거나 잘못된 경우
                If nNext Then
                    jinChk = True
                    chkJin = EscapeSql(Ak.Jinchal)
                    nNext = False
                Else
                    ' The empty table is disposed before leaving, and BR's doctor fields keep
                    ' whatever values they already had.
                    doctorTbl.Dispose()
                    Exit Sub
                End If
            Else
                Exit Do
            End If
        Loop

        BR.Menheo = Trim(doctorTbl.Rows(0)("doctor_meonheo") & "")
        BR.DocName = Trim(doctorTbl.Rows(0)("doctor_name") & "")
        BR.PandokJinchal = doctorTbl.Rows(0)("doctor_code") & ""
        doctorTbl.Dispose()
        doctorTbl = Nothing
    End Sub


    ''' <summary>
    ''' Reads it_bscode from the chart's it row with the highest it_ibymd into BsCode. BsCode is
    ''' written only when a row exists and the value is not DBNull, so otherwise the caller's value
    ''' survives. PacsSave calls this only for Weibgu "1", and the value lands in gd_bscode of a new
    ''' gd09 master.
    ''' </summary>
    Public Sub ItChk(ByVal Chart As String, ByRef BsCode As String)
        Dim SqlCmd As String = " SELECT   it_bscode  FROM   it  "
        SqlCmd &= "  WHERE   it_chart = '" & Chart & "'   "
        SqlCmd &= " ORDER BY  it_ibymd  DESC   "

        Dim tTbl As DataTable
        tTbl = My_SELECT(myCon, SqlCmd, "")
        If tTbl.Rows.Count > 0 Then
            ' DataRow column lookup is case-insensitive when there is no exact match, so
            ' "IT_BSCODE" finds the it_bscode column selected above.
            If Not IsDBNull(tTbl.Rows(0)("IT_BSCODE")) Then
                BsCode = Trim(tTbl.Rows(0)("IT_BSCODE"))
            End If
        End If
        tTbl = Nothing
    End Sub

    ''' <summary>
    ''' Returns the trimmed examdate of the first orderqueue row whose hisorderid equals the
    ''' accession number, or an empty string when none matches. The reportqueue handler passes the
    ''' result to PacsSave as ProDate, where it is stored in bre_etc1 and, for a new master, in
    ''' gd_cymd.
    ''' </summary>
    Private Function ExamDateSeek(ByVal AccessNumber As String) As String
        Dim SqlCmd As String
        SqlCmd = " SELECT examdate FROM orderqueue "
        SqlCmd = SqlCmd & vbLf & " WHERE hisorderid = '" & EscapeSql(AccessNumber) & "' "
        Dim table As DataTable = My_SELECT(myCon, SqlCmd, "")
        If table.Rows.Count = 0 Then
            ExamDateSeek = ""
        Else
            ExamDateSeek = Trim(table.Rows(0).Item("ExamDate") & "")
        End If

        table = Nothing
    End Function

    ''' <summary>
    ''' Computes the next breport number for the study month. A number is the first six characters
    ''' of StudyDate followed by a four-digit zero-padded sequence, so string MAX over bre_num with
    ''' that prefix also gives the numeric maximum. Example: for a six-character prefix P and a
    ''' current maximum of P0041, Mid(…, 7) gives "0041", 41 + 1 = 42, and the result is P0042.
    ''' Callers ask for a number only when the visit key changes, and PacsSave replaces it with the
    ''' visit's existing bre_num when one is stored.
    ''' </summary>
    Private Function MaxYearNo(ByVal Ak As AccessKey) As String
        Dim SqlCmd As String

        ' ifnull turns the NULL that MAX returns for no matching rows into '', which the blank
        ' test below treats as "start at 0001".
        SqlCmd = " SELECT ifnull(MAX(bre_num),'') AS bremax FROM breport  "
        SqlCmd = SqlCmd & vbCrLf & " WHERE LEFT(bre_num, 6) = '" & Left$(Ak.StudyDate, 6) & "' "
        Using tTbl As DataTable = My_SELECT(myCon, SqlCmd, "")
            ' An aggregate without GROUP BY returns one row, so the no-numbers-yet case normally
            ' arrives through the blank check on the next branch; both branches give the same
            ' result.
            If tTbl.Rows.Count = 0 Then
                MaxYearNo = Left$(Ak.StudyDate, 6) & "0001"
                Exit Function
            End If
            If IsDBNull(tTbl.Rows(0)("bremax")) Or Trim(tTbl.Rows(0)("bremax") & "") = "" Then
                MaxYearNo = Left$(Ak.StudyDate, 6) & "0001"
            Else
                ' Characters 7 onward are the sequence; CDbl then CInt convert it and Format pads
                ' it back to at least four digits.
                MaxYearNo = Left$(Ak.StudyDate, 6) & Format(CInt(CDbl(Mid(Trim(tTbl.Rows(0)("bremax") & ""), 7)) + 1), "0000")
            End If
        End Using
    End Function

    ''' <summary>
    ''' Derives birth date, age at Ymd and sex from the Jumin string. Characters 1-2 are the
    ''' two-digit birth year, characters 3-6 the month and day, and character 7 selects both the
    ''' century and the sex. A non-numeric Jumin exits at once and leaves Nai, Sex and BirthDay
    ''' unchanged. Ymd must begin with a four-digit year followed by month and day, because CDbl
    ''' converts its first four characters. injukSeek calls this with the patient's stored value and
    ''' the visit date; PacsSave writes the outputs into a new gd09 row.
    ''' </summary>
    Public Sub NaiQuery(ByVal Ymd As String, ByVal Jumin As String, ByRef Nai As String, ByRef Sex As String, Optional ByRef BirthDay As String = "")
        Dim SYY As String, SMD As String, BMD As String, BYY As String

        If Not IsNumeric(Jumin) Then Exit Sub

        SYY = Left$(Ymd, 4)
        SMD = Mid(Ymd, 5, 4)
        BMD = Mid(Jumin, 3, 4)
        BYY = Left$(Jumin, 2)

        ' Century rule for character 7: "0" or "9" gives 18xx; "3", "4", "7" or "8" give 20xx;
        ' every other digit gives 19xx. For example, a Jumin starting "85" with "1" as character 7
        ' yields birth year 1985.
        If Mid(Jumin, 7, 1) = "0" Or Mid(Jumin, 7, 1) = "9" Then
            BYY = "18" & BYY
        ElseIf Mid(Jumin, 7, 1) = "3" Or Mid(Jumin, 7, 1) = "4" Then
            BYY = "20" & BYY
        ElseIf Mid(Jumin, 7, 1) = "7" Or Mid(Jumin, 7, 1) = "8" Then
            BYY = "20" & BYY
        Else
            BYY = "19" & BYY
        End If

        If BYY = "" Then BYY = "0"
        If Trim(BMD) = "" Then BMD = "0"
        ' BirthDay is the four-digit year followed by the four MMDD characters, eight characters
        ' in all when Jumin is long enough.
        BirthDay = BYY & BMD

        ' Age is the year difference, reduced by one when Ymd's month-day sorts before the birth
        ' month-day. Both are four-character strings, so string order matches calendar order.
        ' Example: a year difference of 35 with a reference month-day of 0310 and a birth
        ' month-day of 0615 gives 34.
        Nai = CStr(CDbl(SYY) - CDbl(BYY))
        ' 년자리 비교
        If SMD < BMD Then
            ' 전날
            Nai = CStr(Nai - 1)
        End If

        Dim SexK As String

        ' The same character 7 decides sex: the odd digits 1, 3, 5, 7 and 9 give "M", and anything
        ' else, including "0", gives "F".
        SexK = Mid(Jumin, 7, 1)
        If SexK = "1" OrElse SexK = "3" OrElse SexK = "5" OrElse SexK = "7" OrElse SexK = "9" Then
            Sex = "M"
        Else
            Sex = "F"
        End If
    End Sub

    ''' <summary>
    ''' Fills the patient fields of a report from the chart's wj row. Name, telephone, postcode and
    ''' address are trimmed copies. The Jumin value is selected through the expression that
    ''' Decryptsql builds, then passed together with wj_enctype to DecryptValue. NaiQuery then
    ''' derives age, sex and birth date from it and the visit date. When the chart has no wj row
    ''' every ByRef output keeps the caller's value, so PacsSave writes whatever BR and PranGd
    ''' already held.
    ''' </summary>
    Private Sub injukSeek(ByVal Chart As String, ByVal Ymd As String, ByRef Suname As String, ByRef Jumin As String _
         , ByRef Post As String, ByRef Juso As String _
         , ByRef Tel As String, ByRef Nai As String, ByRef Sex As String, ByRef BirthDay As String)
        ' Only the first row is read, and the chart value goes into the WHERE clause exactly as
        ' given.
        Dim SqlCmd As String = " SELECT wj_suname, wj_tel, wj_post, wj_bunji, " & Decryptsql("wj_jumin", "wj_jumin") & ", wj_juso, wj_enctype  FROM wj "
        SqlCmd &= vbLf & " WHERE wj_chart = '" & Chart & "' "
        Dim tTbl As DataTable = My_SELECT(myCon, SqlCmd, "")
        If tTbl.Rows.Count > 0 Then
            Suname = Trim(tTbl.Rows(0).Item("wj_suname") & "")
            Jumin = DecryptValue(Trim(tTbl.Rows(0).Item("wj_jumin") & ""), Trim(tTbl.Rows(0).Item("wj_enctype") & ""))
            Tel = Trim(tTbl.Rows(0).Item("wj_tel") & "")
            Post = Trim(tTbl.Rows(0).Item("wj_post") & "")
            Juso = Trim(tTbl.Rows(0).Item("wj_juso") & "")
            NaiQuery(Ymd, Jumin, Nai, Sex, BirthDay)
        End If
        tTbl = Nothing
    End Sub


    ''' <summary>
    ''' Loads the ak row for an accession number from WSREC.DBDir into ak, which is ByRef so the
    ''' caller's key is filled in place. Success is judged only by ak.jyAuto &gt; 0, so a missing
    ''' row and a row with jyAuto 0 both report failure, and PACSOrderComplete skips those orders.
    ''' </summary>
    Private Function GetValueFromAK(ByVal AccessNO As String, ByRef ak As AccessKey) As Boolean
        Dim query As String = String.Format("
                SELECT ak_jrauto, ak_jyauto, ak_saup, ak_chart, ak_ymd, ak_weibgu, ak_yuhyung, ak_jinchal FROM ak
                WHERE ak_AccessNumber = '{0}' ", EscapeSql(AccessNO))
        Dim akTbl As DataTable = My_SELECT(myCon, query, WSREC.DBDir)
        If akTbl.Rows.Count > 0 Then
            Dim dr As DataRow = akTbl.Rows(0)
            ak.jrAuto = dr("ak_jrauto")
            ak.jyAuto = dr("ak_jyauto")
            ak.Saup = Trim(dr("ak_saup") & "")
            ak.Chart = Trim(dr("ak_chart") & "")
            ak.StudyDate = Trim(dr("ak_ymd") & "")
            ak.Category = Trim(dr("ak_weibgu") & "")
            ak.ExamType = Trim(dr("ak_yuhyung") & "")
            ak.Jinchal = Trim(dr("ak_jinchal") & "")
        End If
        ' The table is disposed whether or not a row was found; the return value depends only on
        ' ak.
        akTbl.Dispose()

        Return ak.jyAuto > 0
    End Function

    ''' <summary>
    ''' Finds the jy_mcauto linked to the visit's jy row so that a completed order can be matched to
    ''' its ch rows. It returns 0 in three cases: the site entry WKSREC(Val(Saup)) has kSetup11 "Y",
    ''' the monthly table does not exist, or no live jy row matches jyAuto and the study date. jyTbl
    ''' and JinDB are ByRef outputs that ChUpdateFromMcAuto reuses; they are set before the table
    ''' test but not when the kSetup11 check returns first. Example: Saup "1" with study-date prefix
    ''' P reads table "jy" &amp; P from database WSREC.JinryoDir &amp; "1".
    ''' </summary>
    Private Function GetMcAutoFromJy(ak As AccessKey, ByRef jyTbl As String, ByRef JinDB As String) As Double
        If WKSREC(CInt(Val(ak.Saup))).kSetup11 = "Y" Then
            Return 0
        End If

        Dim mcAuto As Double = 0
        ' The jy tables are split by month, so the first six characters of StudyDate pick the
        ' table.
        jyTbl = $"jy{Left(ak.StudyDate, 6)}"

        JinDB = WSREC.JinryoDir & ak.Saup
        ' Checking existence first keeps the SELECT from naming a monthly table that is absent
        ' from JinDB.
        If Not TableExists(JinDB, jyTbl) Then
            Return 0
        End If
        Dim query = $"
        SELECT jy_mcauto FROM {jyTbl}
        WHERE jy_auto = {ak.jyAuto}
        AND jy_ymd = '{ak.StudyDate}'
        AND jy_dc <> '1' "

        Dim jyTable As DataTable = My_SELECT(myCon, query, JinDB)
        ' Only the first matching row is read; an empty result leaves mcAuto at 0, which tells
        ' PACSOrderComplete not to acknowledge the order.
        If jyTable.Rows.Count > 0 Then mcAuto = jyTable.Rows(0)("jy_mcauto")
        jyTable.Dispose()

        Return mcAuto
    End Function

    ''' <summary>
    ''' Marks as checked the ch rows of one visit whose ch_etc12 equals mcAuto and whose ch_gubun is
    ''' '05'. It also flags their jy rows and recomputes the completion state of the gd05 master
    ''' those rows point to. Each matched ch row gets ch_chk '1' with a *PACS_USER* stamp, and the
    ''' jy row named by its ch_jyauto gets jy_gschk 'Y' in the JinDB database. The function returns
    ''' True on every path.
    ''' </summary>
    Private Function ChUpdateFromMcAuto(ak As AccessKey, mcAuto As Double, jyTbl As String, JinDB As String) As Boolean
        ' The ch tables are also monthly; the study date picks the same month as jyTbl.
        Dim chTbl = $"ch{Left(ak.StudyDate, 6)}"
        ' mcAuto is a Double interpolated into a quoted literal, so a whole number such as 1234 is
        ' compared as the text '1234' against ch_etc12.
        Dim query = $"
        SELECT ch_gdauto, ch_auto, ch_jyauto FROM {chTbl}
        WHERE ch_saup = '{ak.Saup}'
        AND ch_chart = '{ak.Chart}'
        AND ch_ymd = '{ak.StudyDate}'
        AND ch_weibgu = '{ak.Category}'
        AND ch_yuhyung = '{ak.ExamType}'
        AND ch_jinchal = '{ak.Jinchal}'
        AND ch_etc12 = '{mcAuto}'
        AND ch_gubun = '05'
        AND ch_dc <> '1' "
        Dim chTable = My_SELECT(myCon, query, WSREC.DBDir)

        ' Holds ch_gdauto of the last row processed; if it stays 0 no ch row matched, and the gd05
        ' step below is skipped.
        Dim gdAuto As Double = 0
        If chTable.Rows.Count > 0 Then
            For Each row As DataRow In chTable.Rows
                Dim chAuto As Double = row("ch_auto")
                Dim jyAuto As Double = row("ch_jyauto")
                gdAuto = row("ch_gdauto")
                ' The ch update and the jy update go to My_EXECUTE together in one call per row;
                ' the jy statement is qualified with JinDB because that table lives in the other
                ' database.
                query = $"
                UPDATE {chTbl} SET
                  ch_chk = '1'
                , ch_opdate = DATE_FORMAT(now(), '%Y%m%d%H%i%s')
                , ch_opuser = '*PACS_USER*'
                WHERE ch_auto = {chAuto}; "

                'jy_gschk = 'Y'
                query &= $"
                UPDATE {JinDB}.{jyTbl} SET
                  jy_gschk = 'Y'
                WHERE jy_auto = {jyAuto};"
                ' Runs against WSREC.DBDir; only the qualified name routes the second statement to
                ' JinDB.
                My_EXECUTE(myCon, query, WSREC.DBDir)
            Next
        End If
        chTable.Dispose()

        If gdAuto > 0 Then
            Dim gdTable As DataTable
            ' allCheck stays True only if every counted ch row has ch_chk '1'; oneCheck turns True
            ' as soon as one row has it.
            Dim allCheck As Boolean = True
            Dim oneCheck As Boolean = False
            ' Counts only the '05' ch rows of this master with ch_sutakchk '1'. The master itself
            ' must be live, accepted (gd_jupchk '1') and have a gd_sebugubun, otherwise no row
            ' comes back and nothing is updated.
            query = $"
            SELECT ch_chk FROM gd05
            INNER JOIN {chTbl}
            ON gd_auto = ch_gdauto                         
            WHERE gd_auto = {gdAuto} 
            AND gd_chart = '{ak.Chart}'  
            AND gd_sebugubun <> ''
            AND gd_jupchk = '1' 
            AND gd_dc <> '1' 
            AND ch_gdauto = {gdAuto}                
            AND ch_gubun = '05'
            AND ch_sutakchk = '1' 
            AND ch_dc <> '1' "
            gdTable = My_SELECT(myCon, query, WSREC.DBDir)
            Dim res As Boolean = gdTable.Rows.Count > 0
            If res Then
                For Each row As DataRow In gdTable.Rows
                    If Trim(row("ch_chk") & "") = "1" Then
                        oneCheck = True
                    Else
                        allCheck = False
                    End If
                Next
            End If
            gdTable.Dispose()

            '실시간 완료 구분
            If res Then
                ' Mapping to gd05: when every row is checked, gd_chk becomes '1' and gd_okchk '2'
                ' and the completion stamps are set; when only some are checked, gd_chk is '0' and
                ' gd_okchk '1'; when none are, both are '0'. Whenever gd_chk is '0' the completion
                ' stamps are cleared, so a master can drop back from complete.
                Dim ch05CheckValue = "0"
                Dim gd05OkCheckValue = "0"
                If allCheck Then
                    ch05CheckValue = "1"
                    gd05OkCheckValue = "2"
                ElseIf oneCheck Then
                    gd05OkCheckValue = "1"
                End If

                'gd05 okchk == 1 -> 부분완료
                'gd05 okchk == 2 -> 완료
                query = $"
                UPDATE gd05 SET
                  gd_chk = '{ch05CheckValue}'
                , gd_okchk = '{gd05OkCheckValue}'"
                ' Blanks the completion date, time and user fields so a partially done master
                ' carries no completion stamp.
                If ch05CheckValue = "0" Then
                    query &= "
                , gd_cymd = ''
                , gd_ctime = ''
                , gd_cusername = ''
                , gd_opuser = ''
                , gd_opdate =  ''
                , gd_opsign = NULL "
                ElseIf ch05CheckValue = "1" Then
                    ' Completion stamps use the database clock in yyyyMMdd, HHmmss and
                    ' yyyyMMddHHmmss form, with *PACS_USER* as the user.
                    query &= "
                , gd_cymd = DATE_FORMAT(Now(), '%Y%m%d')
                , gd_ctime = DATE_FORMAT(Now(), '%H%i%s')
                , gd_cusername = '*PACS_USER*'
                , gd_opuser = '*PACS_USER*'
                , gd_opdate = DATE_FORMAT(Now(), '%Y%m%d%H%i%s')
                , gd_opsign = NULL "
                End If
                query &= $"
                WHERE gd_auto = {gdAuto} "
                My_EXECUTE(myCon, query, WSREC.DBDir)

                ' For Category "2" the visit's jd rows are reset: jd_check '0', jd_boryu '0',
                ' jd_etc7 '1'. The reason text is the first fixed text when every row is checked
                ' and the second otherwise, which also covers the case where none is checked.
                If ak.Category = "2" Then
                    '예약 jd_check = '0' 변경
                    Dim sayu As String = If(ch05CheckValue = "1", "촬영완료", "부분완료")
                    query = $"
                    UPDATE jd SET 
                    jd_check = '0', 
                    jd_boryu = '0', 
                    jd_etc7 = '1', 
                    jd_sayu = '{sayu}' 
                    WHERE jd_saup = '{ak.Saup}' 
                    AND jd_chart = '{ak.Chart}' 
                    AND jd_ymd = '{ak.StudyDate}' 
                    AND jd_yuhyung = '{ak.ExamType}' 
                    AND jd_jinchal = '{ak.Jinchal}' "
                    My_EXECUTE(myCon, query, WSREC.DBDir)
                End If
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the doctor_code of a doctor with exactly this name who is valid on Ymd, or an empty
    ''' string when there is none. Valid means doctor_ymd on or before Ymd, and doctor_jungji empty
    ''' or strictly after Ymd. Among several matches the newest doctor_ymd wins, then the lowest
    ''' code. The reportwl handler run by Run uses this to turn CREATOR_NAME into a code before
    ''' PacsSave.
    ''' </summary>
    Private Function jinchalCodeSeekFromName(doctorName As String, Ymd As String) As String
        Dim SqlCmd As String
        Dim doctorTbl As DataTable
        SqlCmd = " SELECT doctor_code FROM doctor
      WHERE doctor_name = '" & EscapeSql(doctorName) & "'
      AND doctor_ymd <= '" & Ymd & "'
      AND ( doctor_jungji = '' OR ( doctor_jungji <> '' AND doctor_jungji > '" & Ymd & "' ))
      ORDER BY doctor_ymd DESC, doctor_code ASC "

        ' Reads through WSREC.DBDir, while DocQuery reads the doctor table with an empty database
        ' argument.
        doctorTbl = My_SELECT(myCon, SqlCmd, WSREC.DBDir)
        If doctorTbl.Rows.Count < 1 Then
            ' 판독의코드가 없거나 잘못된 경우
            jinchalCodeSeekFromName = ""
        Else
            jinchalCodeSeekFromName = Trim(doctorTbl.Rows(0)("doctor_code") & "")
        End If
        doctorTbl.Dispose()
        doctorTbl = Nothing
    End Function

    ''' <summary>
    ''' Polls resresulttab for rows whose RESSTATUS is not 'R' and saves each one as a report. For
    ''' Setup19 "6" the table is read and updated through the main MySQL connection. For any other
    ''' value a SQL Server connection is opened using the comma-separated WSREC.NursePrt (two or
    ''' more parts) and the first three characters of WSREC.VitalPrt; the method returns silently
    ''' when that fails. Each row is marked 'R' after processing, whether or not its accession
    ''' number matched an ak row, so an unmatched report is not read again.
    ''' </summary>
    Private Sub PACSReportPACSPLUS()
        Dim PACSConn As SqlConnection = Nothing

        If Trim(WSREC.Setup19) <> "6" Then
            Dim ServerInfo() As String = Split(WSREC.NursePrt, ",")

            ' UBound below 1 means WSREC.NursePrt has no comma; "a,b" gives UBound 1 and
            ' continues.
            If UBound(ServerInfo) < 1 Then
                Exit Sub
            Else
                ' MSSQLConnection1 receives PACSConn ByRef-style and reports success; a False
                ' result leaves the method before any row is read.
                If Not MSSQLConnection1(PACSConn, Trim(Mid(WSREC.VitalPrt, 1, 3)), ServerInfo(0), ServerInfo(1)) Then Exit Sub
            End If
        End If

        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim ak As AccessKey
        Dim BR As BReportData
        Dim work_Date As String
        Dim opinion1, opinion2, opinion3 As String
        Dim SaveDataExist As Boolean

        ' The Old* variables hold the visit key of the previous row. Within one run, consecutive
        ' reports of the same visit share one new number, and only the first of them carries
        ' SaveDataExist True, which lets PacsSave create the gd09 master once per visit.
        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim readingDate As String
        Dim pandokDate As String
        Dim confirmDate As String

        ' Passed to PacsSave as Ymd, which becomes gd_jupymd of a new master.
        Dim Today As String = Format(Date.Today, "yyyyMMdd")

        sqlconmain = " SELECT * FROM resresulttab  "
        sqlconmain = sqlconmain & vbLf & " WHERE RESSTATUS  <> 'R' "
        sqlconmain = sqlconmain & vbLf & " ORDER BY patientid ASC "

        If Trim(WSREC.Setup19) = "6" Then
            PACSResult = My_SELECT(myCon, sqlconmain, "")
        Else
            ' The SqlDataAdapter opens and closes nothing extra here because PACSConn was already
            ' opened above; the first table of the filled DataSet holds the rows.
            Dim adap1 As New SqlDataAdapter(sqlconmain, PACSConn)
            Dim ds1 As New DataSet
            adap1.Fill(ds1)
            PACSResult = ds1.Tables(0)
        End If

        If PACSResult.Rows.Count > 0 Then
            ' ak is created once and reused. Only AccessNumber is reset per row; the visit fields
            ' are overwritten only when an ak row is found.
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = row1("AccessNumber") & ""
                ' Setup19 "1" or "E" takes Result when readingcode is "U" and opinion otherwise.
                ' "5" or "6" join the non-blank Opinion1-3, each preceded by a line break, so that
                ' text starts with vbCrLf.
                If Trim(WSREC.Setup19) = "1" Or Trim(WSREC.Setup19) = "E" Then
                    If UCase(Trim(row1("readingcode"))) = "U" Then
                        BR.Result = Trim(row1("Result") & "")
                    Else
                        BR.Result = Trim(row1("opinion") & "")
                    End If
                ElseIf Trim(WSREC.Setup19) = "5" Or Trim(WSREC.Setup19) = "6" Then
                    opinion1 = Trim(row1("Opinion1") & "")
                    opinion2 = Trim(row1("Opinion2") & "")
                    opinion3 = Trim(row1("Opinion3") & "")

                    If Trim(opinion1) <> "" Then
                        BR.Result = BR.Result & vbCrLf & opinion1
                    End If
                    If Trim(opinion2) <> "" Then
                        BR.Result = BR.Result & vbCrLf & opinion2
                    End If
                    If Trim(opinion3) <> "" Then
                        BR.Result = BR.Result & vbCrLf & opinion3
                    End If
                End If
                ' work_Date holds Orderdate only for the doctorMeonheoSeek call below; it is
                ' replaced with the first eight characters of studydate before PacsSave sees it.
                work_Date = Trim(row1("Orderdate") & "")
                BR.Result = GetStr(BR.Result, 0)

                BR.DocName = Trim(row1("PhysicianName") & "")
                BR.PandokJinchal = Trim(row1("PhysicianID") & "")

                ' A value written into BR.Menheo here is overwritten by DocQuery inside PacsSave
                ' whenever a doctor row is found.
                doctorMeonheoSeek(BR.PandokJinchal, work_Date, BR.Menheo)

                work_Date = Left$(Trim(row1("studydate") & ""), 8)
                confirmDate = Trim(row1("ConfirmDate") & "")
                readingDate = Trim(row1("ReadingDate") & "")
                ' ConfirmDate wins over ReadingDate. PacsSave takes the time from it only when it
                ' is exactly 14 characters, but any non-blank value supplies the report date.
                pandokDate = If(confirmDate = "", readingDate, confirmDate)

                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                    ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                    ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                    ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                    ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                    ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                    ' ak_dup goes through CInt, so this row's value must be numeric text.
                    ak.DupCount = CInt(Trim(akTbl.Rows(0).Item("ak_dup") & ""))
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                    ' A change in any of the six trimmed visit fields starts a new report number
                    ' for this visit.
                    If Trim(Oldsaup) <> Trim(ak.Saup) _
                            Or Trim(OldWeibgu) <> Trim(ak.Category) _
                            Or Trim(OldChart) <> Trim(ak.Chart) _
                            Or Trim(OldYuhyng) <> Trim(ak.ExamType) _
                            Or Trim(OldYmd) <> Trim(ak.StudyDate) _
                            Or Trim(OldJinchal) <> Trim(ak.Jinchal) Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' PacsSave runs only for accession numbers present in ak; the status update
                    ' below runs for every row.
                    PacsSave(Today, SaveDataExist, work_Date, ak, BR, pandokDate)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE RESRESULTTAB SET "
                SqlCmd = SqlCmd & vbCrLf & " RESSTATUS = 'R' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE AccessNumber = "

                ' Setup "6" updates through myCon with an escaped literal; other setups use a
                ' parameterised command on PACSConn.
                If Trim(WSREC.Setup19) = "6" Then
                    SqlCmd = SqlCmd & "'" & EscapeSql(ak.AccessNumber) & "' "
                    My_EXECUTE(myCon, SqlCmd, "")
                Else
                    SqlCmd = SqlCmd & "@AccessNumber "
                    Dim sqlco1 As SqlCommand = New SqlCommand(SqlCmd, PACSConn)
                    sqlco1.Parameters.AddWithValue("@AccessNumber", ak.AccessNumber)
                    sqlco1.ExecuteNonQuery()
                End If
            Next
        End If

        PACSResult = Nothing

        ' PACSConn exists only for non-"6" setups, so it is closed only on that path.
        If Trim(WSREC.Setup19) <> "6" Then
            If PACSConn.State = ConnectionState.Open Then PACSConn.Close()
            PACSConn = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Polls pacs_report for rows with status '2' or 'Y', type 'C' or 'E', and readflag NULL or 0,
    ''' in pacsocsbridgekey order, saving each through PacsSave. The row carries only a doctor name,
    ''' so PandokJinchal stays blank and DocQuery searches by that name. timedate is formatted to 14
    ''' characters: its first eight become ProDate and the full value becomes pandokDate, so both
    ''' the report date and the time come from it. Every row then gets readflag 1 by its oID,
    ''' matched or not.
    ''' </summary>
    Private Sub PACSReportTECHHEIM()
        Dim PACSResult As DataTable
        Dim SqlCmd As String

        Dim sqlcon As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim DataKey As Long
        Dim Today As String = Format(Date.Today, "yyyyMMdd")
        sqlcon = " SELECT * FROM pacs_report "
        ' Rows already flagged stay out of the poll because readflag is set to 1 below.
        sqlcon = sqlcon & vbLf & " WHERE status IN ('2', 'Y') "
        sqlcon = sqlcon & vbLf & " AND ( type IN ( 'C', 'E' ) ) "
        sqlcon = sqlcon & vbLf & " AND ( readflag IS NULL OR readflag = 0 ) "
        sqlcon = sqlcon & vbLf & " ORDER BY pacsocsbridgekey ASC "
        PACSResult = My_SELECT(myCon, sqlcon, "")
        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean
        Dim work_Date As String

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ' oID identifies the source row for the final readflag update.
                DataKey = row1("oID")
                ak.AccessNumber = Trim(row1("pacsocsbridgekey") & "")

                BR.Result = Trim(row1("reporttext") & "")
                ' Format with the yyyyMMddHHmmss pattern yields the 14-character form PacsSave
                ' needs before it will use the time part.
                work_Date = Format(row1.Item("timedate"), "yyyyMMddHHmmss")

                BR.PandokJinchal = ""
                ' BR.DocName is the only doctor input here; DocQuery takes its name-search branch
                ' because PandokJinchal is blank.
                BR.DocName = Trim(row1("readingdr") & "")

                SqlCmd = " SELECT * FROM ak "
                SqlCmd &= " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                    ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                    ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                    ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                    ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                    ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                    ak.DupCount = akTbl.Rows(0).Item("ak_dup")
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                    ' The same visit-key test as in the other pollers, here on the already-trimmed
                    ' ak values.
                    If Oldsaup <> ak.Saup _
                            Or OldWeibgu <> ak.Category _
                            Or OldChart <> ak.Chart _
                            Or OldYuhyng <> ak.ExamType _
                            Or OldYmd <> ak.StudyDate _
                            Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' The first eight characters of the formatted timedate become ProDate, and the
                    ' full 14 characters become pandokDate.
                    PacsSave(Today, SaveDataExist, Left(work_Date, 8), ak, BR, work_Date)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE pacs_report SET "
                SqlCmd = SqlCmd & vbCrLf & " readflag = 1 "
                SqlCmd = SqlCmd & vbCrLf & " WHERE oid = " & DataKey & " "

                ' readflag is set even when no ak row matched, so such reports are not read again.
                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If

        PACSResult = Nothing
    End Sub


    Private Sub PACSReportIVIEW()
        Dim oldKey As String = ""

        Dim saveChk As Boolean = False

        Dim Today As String = Format(Date.Today, "yyyyMMdd")

        ' 판독 가져오기
        Dim query As String = "SELECT * FROM iView_Report
                          WHERE Status = ''"
        ' The typed model list replaces the DataTable used by the other pollers; the "cs2002"
        ' argument selects the database for each Dp call.
        Dim tableList = DpQuery(Of Iview_Report)(myCon, query, Nothing, "cs2002")
        If tableList.Count > 0 Then
            Dim BR As BReportData
            Dim ak = New AccessKey
            For Each dr In tableList
                BR = New BReportData
                saveChk = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = dr.AccessionNumber
                Dim dateStr = ""
                Dim accessDate = ""

                BR.Result = dr.Reading
                If Trim(dr.Conclusion) <> "" Then
                    BR.Result = $"{BR.Result}{vbCrLf}{dr.Conclusion}"
                End If
                BR.Result = GetStr(BR.Result, 0)

                '판독자(코드 또는 이름)
                If IsNumeric(dr.DoctorName) Then BR.PandokJinchal = dr.DoctorName Else BR.DocName = dr.DoctorName

                Dim updateDate = dr.UpdateDate
                If Not String.IsNullOrEmpty(updateDate) Then
                    ' CDate parses UpdateDate with the current culture, and a value it cannot read
                    ' throws out of the method.
                    dateStr = CDate(updateDate).ToString("yyyyMMddHHmmss")
                    accessDate = CDate(updateDate).ToString("yyyyMMdd")
                End If

                query = " SELECT * FROM ak 
        WHERE ak_accessnumber = @AccessNumber "
                ' The ak model is mapped field by field; Ymd and Dup are trimmed, and the other
                ' values are copied as the model holds them.
                Dim akRow = DpQueryFirst(Of pelnodexModels.Cs2002.Ak)(myCon, query, New With {Key .AccessNumber = ak.AccessNumber}, "cs2002")
                If akRow IsNot Nothing Then
                    ak.Auto = akRow.Auto
                    ak.jrAuto = akRow.JrAuto
                    ak.jyAuto = akRow.JyAuto
                    ak.Saup = akRow.Saup
                    ak.Category = akRow.Weibgu
                    ak.Chart = akRow.Chart
                    ak.ExamType = akRow.Yuhyung
                    ak.Jinchal = akRow.Jinchal
                    ak.StudyDate = Trim(akRow.Ymd)
                    ak.DupCount = Trim(akRow.Dup)
                    ak.LinkNo = akRow.LinkNumber

                    ' The six key fields are concatenated into one string; a change in that string
                    ' starts a new report number.
                    Dim curKey = $"{Trim(ak.Saup)}{Trim(ak.Category)}{Trim(ak.Chart)}{Trim(ak.ExamType)}{Trim(ak.Jinchal)}{Trim(ak.StudyDate)}"
                    If Trim(oldKey) <> Trim(curKey) Then
                        BR.Num = MaxYearNo(ak)
                        saveChk = True
                        oldKey = Trim(curKey)
                    End If
                    ' Today is the master's acceptance date, and accessDate and dateStr carry the
                    ' report's own date and time.
                    PacsSave(Today, saveChk, accessDate, ak, BR, dateStr)
                End If
                query = " 
        UPDATE iView_Report SET
        Status = 'C'
        WHERE AccessionNumber =  @AccessNumber "
                ' Status 'C' is written for every row, including ones whose accession number has
                ' no ak row.
                DpExecute(myCon, query, New With {Key .AccessNumber = ak.AccessNumber}, "cs2002")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Polls mwl rows whose scheduled_proc_status is '200' in accession_no order, saves the
    ''' diagnosis text, and sets the status to '240'. No doctor is read from the row, so DocQuery
    ''' resolves one from the visit's ak_jinchal. slipTime stays empty, so ProDate is blank, and
    ''' PacsSave stamps the report with the server time because no pandokDate is passed.
    ''' </summary>
    Private Sub PACSReportCLIT()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim Today As String = Format(Date.Today, "yyyyMMdd")
        sqlconmain = " SELECT * FROM mwl  "
        sqlconmain = sqlconmain & vbLf & " WHERE scheduled_proc_status = '200' "
        sqlconmain = sqlconmain & vbLf & " ORDER BY accession_no ASC "
        PACSResult = My_SELECT(myCon, sqlconmain, "")
        Dim BR As BReportData
        Dim slipTime As String
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = Trim(row1("accession_no") & "")
                ' GetStr is applied to the trimmed diagnosis before PacsSave applies it again to
                ' build the stored text.
                BR.Result = GetStr(Trim(row1("diagnosis") & ""), 0)

                BR.PandokJinchal = ""

                slipTime = ""
                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "'  "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                    ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                    ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                    ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                    ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                    ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                    ak.DupCount = akTbl.Rows(0).Item("ak_dup")
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                    If Oldsaup <> ak.Saup _
                            Or OldWeibgu <> ak.Category _
                            Or OldChart <> ak.Chart _
                            Or OldYuhyng <> ak.ExamType _
                            Or OldYmd <> ak.StudyDate _
                            Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' The call omits pandokDate, so PacsSave's optional default leads to the
                    ' server time.
                    PacsSave(Today, SaveDataExist, slipTime, ak, BR)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE mwl SET "
                SqlCmd = SqlCmd & vbCrLf & " scheduled_proc_status = '240' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE accession_no = '" & EscapeSql(ak.AccessNumber) & "' "
                ' The status moves to '240' for every polled row, so it drops out of the '200'
                ' filter.
                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If
        PACSResult = Nothing
    End Sub

    ''' <summary>
    ''' Polls t_hl_report rows whose rec_stat is not 'C' in placer_order_number order, and marks
    ''' each 'C' afterwards. rec_date decides the dates: a DateTime value gives ProDate (eight
    ''' characters) and pandokDate (14 characters). Any other value, such as DBNull, leaves ProDate
    ''' as today and pandokDate empty, so PacsSave uses the server time. The UPDATE text is passed
    ''' to ErrLog2 before it runs.
    ''' </summary>
    Private Sub PACSReportRAYPAX()
        Dim SqlCmd As String

        Dim PACSResult As DataTable

        Dim sqlcon As String
        Dim akTbl As DataTable

        Dim oldKey As String = ""

        Dim work_Date As String
        Dim work_Time As String

        Dim Today As String = Format(Date.Today, "yyyyMMdd")
        sqlcon = " SELECT * FROM t_hl_report "
        sqlcon = sqlcon & vbLf & " WHERE rec_stat <> 'C' "
        sqlcon = sqlcon & vbLf & " ORDER BY placer_order_number ASC "
        PACSResult = My_SELECT(myCon, sqlcon, "")
        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean
        Dim curKey As String

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = Trim(row1("placer_order_number") & "")
                BR.Result = GetStr(Trim(row1("report_string") & ""), 0)

                Dim recDateTime = row1("rec_date")
                work_Date = Date.Now.ToString("yyyyMMdd")
                work_Time = ""
                ' TypeOf is False for DBNull and for string values, so only a real DateTime column
                ' value supplies the report's date and time.
                If TypeOf recDateTime Is DateTime Then
                    Dim recDate As DateTime = recDateTime
                    work_Date = Format(recDate, "yyyyMMdd")
                    work_Time = Format(recDate, "yyyyMMddHHmmss")
                End If

                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Auto = akTbl.Rows(0).Item("ak_auto")
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                    ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                    ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                    ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                    ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                    ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                    ak.DupCount = Trim(akTbl.Rows(0).Item("ak_dup") & "")
                    ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                    curKey = Trim(ak.Saup) & Trim(ak.Category) & Trim(ak.Chart) & Trim(ak.ExamType) & Trim(ak.Jinchal) & Trim(ak.StudyDate)

                    If Trim(oldKey) <> Trim(curKey) Then
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                        oldKey = Trim(curKey)
                    End If
                    ' work_Time is either 14 characters or empty, so PacsSave either takes the
                    ' report time from it or falls back to the server clock.
                    PacsSave(Today, SaveDataExist, work_Date, ak, BR, work_Time)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE t_hl_report SET "
                SqlCmd = SqlCmd & vbCrLf & " rec_stat = 'C' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE placer_order_number = '" & EscapeSql(ak.AccessNumber) & "' "

                ' The statement text is logged with False as the second argument before execution.
                ErrLog2(SqlCmd, False)
                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If

        PACSResult = Nothing
    End Sub

    ''' <summary>
    ''' Polls rayinterface for 'ORU'/'UPD' rows with result_status 'F' or 'R', saves Reading2, and
    ''' sets result_status to 'E' by insert_key, which identifies the source row rather than the
    ''' accession number. readymd is passed as ProDate and readymd &amp; readtime as pandokDate.
    ''' PacsSave uses that time part only when the joined string is exactly 14 characters, such as
    ''' eight date digits plus six time digits. The report date still comes from its first eight
    ''' characters.
    ''' </summary>
    Private Sub PACSReportMEDPAX()
        Dim PACSResult As DataTable

        Dim SqlCmd As String

        Dim sqlcon As String
        Dim akTbl As DataTable

        Dim insertKey As String
        Dim readymd As String
        Dim readtime As String

        Dim oldKey As String = ""

        Dim Today As String = Format(Date.Today, "yyyyMMdd")
        Dim curKey As String
        sqlcon = " SELECT * FROM rayinterface "
        sqlcon &= vbLf & " WHERE message_gu = 'ORU' "
        sqlcon &= vbLf & " AND event_gu = 'UPD' "
        sqlcon &= vbLf & " AND result_status IN ( 'F', 'R' ) "
        sqlcon &= vbLf & " ORDER BY access_id ASC "
        PACSResult = My_SELECT(myCon, sqlcon, "")
        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ' insert_key is kept aside because the final update targets the source row by it.
                insertKey = Trim(row1("insert_key") & "")
                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = Trim(row1("access_id") & "")
                BR.Result = GetStr(Trim(row1("Reading2") & ""), 0)

                readymd = Trim(row1("readymd") & "")
                readtime = Trim(row1("readtime") & "")

                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
                akTbl = My_SELECT(myCon, SqlCmd, "")

                If akTbl.Rows.Count > 0 Then
                    ak.Auto = akTbl.Rows(0).Item("ak_auto")
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                    ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                    ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                    ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                    ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                    ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                    ak.DupCount = Trim(akTbl.Rows(0).Item("ak_dup") & "")
                    ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                    curKey = Trim(ak.Saup) & Trim(ak.Category) & Trim(ak.Chart) & Trim(ak.ExamType) & Trim(ak.Jinchal) & Trim(ak.StudyDate)
                    If Trim(oldKey) <> Trim(curKey) Then
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                        oldKey = Trim(curKey)
                    End If
                    ' When readtime is shorter than six characters the joined value is not 14
                    ' long, so the time comes from the server while the date still comes from
                    ' readymd.
                    PacsSave(Today, SaveDataExist, readymd, ak, BR, readymd & readtime)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE rayinterface SET "
                SqlCmd = SqlCmd & vbCrLf & " result_status = 'E' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE insert_key = '" & EscapeSql(insertKey) & "' "

                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Polls hisreadingtab rows where readstatus or readstatuspolling is not 'R'. It joins the
    ''' non-blank Reading1-4 with line breaks, then sets both flags to 'R' so the row leaves the
    ''' poll. readingdrid supplies the doctor code, and the first eight characters of readingdate
    ''' become ProDate. No pandokDate is passed, so the report time is the server time.
    ''' </summary>
    Private Sub PACSReportZeroPACS()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Result1 As String
        Dim Result2 As String
        Dim Result3 As String
        Dim Result4 As String

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""
        Dim readingdate As String

        Dim Today As String = Format(Date.Today, "yyyyMMdd")

        sqlconmain = " 
SELECT * FROM hisreadingtab  
WHERE readstatus <> 'R' 
OR readstatuspolling <> 'R'
ORDER BY patid ASC, accessno ASC "
        PACSResult = My_SELECT(myCon, sqlconmain, "")
        ' An empty poll returns before any work or state is set up.
        If PACSResult.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean

        ak = New AccessKey
        For Each row1 As DataRow In PACSResult.Rows
            BR = New BReportData
            SaveDataExist = False

            ak.AccessNumber = ""
            BR.Result = ""
            BR.PandokJinchal = ""

            ak.AccessNumber = Trim(row1("accessno") & "")
            Result1 = Trim(row1("Reading1") & "")
            Result2 = Trim(row1("Reading2") & "")
            Result3 = Trim(row1("Reading3") & "")
            Result4 = Trim(row1("Reading4") & "")

            ' Each non-blank part is preceded by a line break, so the joined text starts with
            ' vbCrLf when any part exists.
            If Trim(Result1) <> "" Then
                BR.Result = BR.Result & vbCrLf & Result1
            End If
            If Trim(Result2) <> "" Then
                BR.Result = BR.Result & vbCrLf & Result2
            End If
            If Trim(Result3) <> "" Then
                BR.Result = BR.Result & vbCrLf & Result3
            End If
            If Trim(Result4) <> "" Then
                BR.Result = BR.Result & vbCrLf & Result4
            End If
            BR.Result = GetStr(BR.Result, 0)

            ' Taken as a code; DocQuery searches it as an exact code when it is a two-digit
            ' number, and also when no name is available.
            BR.PandokJinchal = Trim(row1("readingdrid") & "")
            readingdate = Left$(Trim(row1("readingdate") & ""), 8)

            SqlCmd = " SELECT * FROM ak "
            SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
            akTbl = My_SELECT(myCon, SqlCmd, "")
            If akTbl.Rows.Count > 0 Then
                ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                ak.DupCount = CInt(Trim(akTbl.Rows(0).Item("ak_dup") & ""))
                ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                If Trim(Oldsaup) <> Trim(ak.Saup) _
                        Or Trim(OldWeibgu) <> Trim(ak.Category) _
                        Or Trim(OldChart) <> Trim(ak.Chart) _
                        Or Trim(OldYuhyng) <> Trim(ak.ExamType) _
                        Or Trim(OldYmd) <> Trim(ak.StudyDate) _
                        Or Trim(OldJinchal) <> Trim(ak.Jinchal) Then
                    Oldsaup = ak.Saup
                    OldWeibgu = ak.Category
                    OldChart = ak.Chart
                    OldYuhyng = ak.ExamType
                    OldYmd = ak.StudyDate
                    OldJinchal = ak.Jinchal
                    BR.Num = MaxYearNo(ak)
                    SaveDataExist = True
                End If

                PacsSave(Today, SaveDataExist, readingdate, ak, BR)
            End If
            akTbl = Nothing

            ' Both flags are set together, because the poll picks up a row when either one is not
            ' 'R'.
            SqlCmd = $" 
UPDATE hisreadingtab SET 
  readstatus = 'R' 
, readstatuspolling = 'R' 
WHERE Accessno = '{EscapeSql(ak.AccessNumber)}' "
            My_EXECUTE(myCon, SqlCmd, "")
        Next

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Polls zettapacsreport rows with flag 'Y' and report_stat 5010 or 6010, joins report_text and
    ''' Conclusion, and uses read_doc_id as the doctor code. The first eight characters of read_date
    ''' become ProDate, and ADDCONFIRM_DATE becomes pandokDate. After each row the flag is
    ''' overwritten with the ServerTimeSeek() string, which takes the row out of the flag = 'Y'
    ''' filter. Run calls this after PACSOrderComplete for setting "G".
    ''' </summary>
    Private Sub PACSReportZettaPACS()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Result1 As String

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""
        Dim readingdate As String

        Dim Today As String = Format(Date.Now.Date(), "yyyyMMdd")

        sqlconmain = " SELECT * FROM zettapacsreport  "
        sqlconmain = sqlconmain & vbLf & " WHERE flag = 'Y' "
        sqlconmain = sqlconmain & vbLf & " AND report_stat IN ( 5010, 6010 ) "
        sqlconmain = sqlconmain & vbLf & " ORDER BY accession_num ASC "
        PACSResult = My_SELECT(myCon, sqlconmain, "")
        If PACSResult.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean
        Dim DataKey As Long
        Dim conclusionText As String
        Dim ADDCONFIRM_DATE As String

        ak = New AccessKey
        For Each row1 As DataRow In PACSResult.Rows
            BR = New BReportData
            SaveDataExist = False

            ak.AccessNumber = ""
            BR.Result = ""
            BR.PandokJinchal = ""

            ' report_key identifies the source row for the final flag update.
            DataKey = row1("report_key")

            ak.AccessNumber = Trim(row1("accession_num") & "")
            Result1 = Trim(row1("report_text") & "")
            conclusionText = Trim(row1("Conclusion") & "")

            If Trim(Result1) <> "" Then
                BR.Result = BR.Result & vbCrLf & Result1
            End If
            If Trim(conclusionText) <> "" Then
                BR.Result = BR.Result & vbCrLf & conclusionText
            End If
            BR.Result = GetStr(BR.Result, 0)

            BR.PandokJinchal = Trim(row1("read_doc_id") & "")
            readingdate = Left$(Trim(row1("read_date") & ""), 8)
            ADDCONFIRM_DATE = Trim(row1("ADDCONFIRM_DATE") & "")

            SqlCmd = " SELECT * FROM ak "
            SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
            akTbl = My_SELECT(myCon, SqlCmd, "")
            If akTbl.Rows.Count > 0 Then
                ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                ak.DupCount = CInt(Trim(akTbl.Rows(0).Item("ak_dup") & ""))
                ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                If Trim(Oldsaup) <> Trim(ak.Saup) _
                        Or Trim(OldWeibgu) <> Trim(ak.Category) _
                        Or Trim(OldChart) <> Trim(ak.Chart) _
                        Or Trim(OldYuhyng) <> Trim(ak.ExamType) _
                        Or Trim(OldYmd) <> Trim(ak.StudyDate) _
                        Or Trim(OldJinchal) <> Trim(ak.Jinchal) Then
                    Oldsaup = ak.Saup
                    OldWeibgu = ak.Category
                    OldChart = ak.Chart
                    OldYuhyng = ak.ExamType
                    OldYmd = ak.StudyDate
                    OldJinchal = ak.Jinchal
                    BR.Num = MaxYearNo(ak)
                    SaveDataExist = True
                End If

                ' ADDCONFIRM_DATE gives the report time only when it is exactly 14 characters; a
                ' non-blank value of any length still supplies the report date.
                PacsSave(Today, SaveDataExist, readingdate, ak, BR, ADDCONFIRM_DATE)
            End If
            akTbl = Nothing

            SqlCmd = " UPDATE zettapacsreport SET "
            ' The new flag value is whatever ServerTimeSeek returns, which differs from 'Y', so
            ' the row is not read again.
            SqlCmd = SqlCmd & vbLf & " flag = '" & ServerTimeSeek() & "' "
            SqlCmd = SqlCmd & vbLf & " WHERE report_key = " & DataKey & " "

            My_EXECUTE(myCon, SqlCmd, "")
        Next

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Polls emtechreport rows with flag 'Y' in accessno order. A failure while reading the poll
    ''' table is caught and the method returns quietly; errors inside the per-row loop are not
    ''' caught here. Report, recommand and finding are joined when non-blank, and docid is the
    ''' doctor code. reportdttm supplies ProDate (eight characters) and pandokDate (14 characters).
    ''' Afterwards flag is set to the server time for the accession number.
    ''' </summary>
    Private Sub PACSReportEMTech()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim ReportText1 As String

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim Today As String = Format(Date.Now.Date(), "yyyyMMdd")
        Dim RecommandText As String
        Dim FindingText As String
        Dim readymd As String
        Dim readtme As String

        ' The Try covers only the poll query, so an empty or failed read both end the method with
        ' nothing processed.
        Try
            sqlconmain = " SELECT * FROM emtechreport  "
            sqlconmain = sqlconmain & vbLf & " WHERE flag = 'Y' "
            sqlconmain = sqlconmain & vbLf & " ORDER BY accessno ASC "
            PACSResult = My_SELECT(myCon, sqlconmain, "")
            If PACSResult.Rows.Count = 0 Then
                Exit Sub
            End If

        Catch ex As Exception
            Exit Sub
        End Try

        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean

        ak = New AccessKey
        For Each row1 As DataRow In PACSResult.Rows
            BR = New BReportData
            SaveDataExist = False

            ak.AccessNumber = ""
            BR.Result = ""
            BR.PandokJinchal = ""

            ak.AccessNumber = Trim(row1("accessno") & "")
            ReportText1 = Trim(row1("report") & "")
            RecommandText = Trim(row1("recommand") & "")
            FindingText = Trim(row1("finding") & "")

            If Trim(ReportText1) <> "" Then
                BR.Result = BR.Result & vbCrLf & ReportText1
            End If
            If Trim(RecommandText) <> "" Then
                BR.Result = BR.Result & vbCrLf & RecommandText
            End If
            If Trim(FindingText) <> "" Then
                BR.Result = BR.Result & vbCrLf & FindingText
            End If

            BR.Result = GetStr(BR.Result, 0)

            BR.PandokJinchal = Trim(row1("docid") & "")

            ' reportdttm must convert to a date; CDate throws on DBNull or on unreadable text, and
            ' that exception leaves the method.
            Dim reportdate As DateTime = CDate(row1("reportdttm"))
            readymd = Format(reportdate, "yyyyMMdd")
            readtme = Format(reportdate, "yyyyMMddHHmmss")

            SqlCmd = " SELECT * FROM ak "
            SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "' "
            akTbl = My_SELECT(myCon, SqlCmd, "")
            If akTbl.Rows.Count > 0 Then
                ak.Saup = Trim(akTbl.Rows(0).Item("ak_saup") & "")
                ak.Category = Trim(akTbl.Rows(0).Item("ak_weibgu") & "")
                ak.Chart = Trim(akTbl.Rows(0).Item("ak_chart") & "")
                ak.ExamType = Trim(akTbl.Rows(0).Item("ak_yuhyung") & "")
                ak.Jinchal = Trim(akTbl.Rows(0).Item("ak_jinchal") & "")
                ak.StudyDate = Trim(akTbl.Rows(0).Item("ak_ymd") & "")
                ak.DupCount = CInt(Trim(akTbl.Rows(0).Item("ak_dup") & ""))
                ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                ak.LinkNo = Trim(akTbl.Rows(0).Item("ak_linknumber") & "")

                If Trim(Oldsaup) <> Trim(ak.Saup) _
                        Or Trim(OldWeibgu) <> Trim(ak.Category) _
                        Or Trim(OldChart) <> Trim(ak.Chart) _
                        Or Trim(OldYuhyng) <> Trim(ak.ExamType) _
                        Or Trim(OldYmd) <> Trim(ak.StudyDate) _
                        Or Trim(OldJinchal) <> Trim(ak.Jinchal) Then
                    Oldsaup = ak.Saup
                    OldWeibgu = ak.Category
                    OldChart = ak.Chart
                    OldYuhyng = ak.ExamType
                    OldYmd = ak.StudyDate
                    OldJinchal = ak.Jinchal
                    BR.Num = MaxYearNo(ak)
                    SaveDataExist = True
                End If
                ' Both date forms come from the same reportdttm, so the report date and time
                ' agree.
                PacsSave(Today, SaveDataExist, readymd, ak, BR, readtme)
            End If
            akTbl = Nothing

            SqlCmd = " UPDATE emtechreport "
            ' The update is keyed by accessno, so every flag-'Y' row with that accession number is
            ' released at once.
            SqlCmd = SqlCmd & vbLf & " SET flag = '" & ServerTimeSeek() & "' "
            SqlCmd = SqlCmd & vbLf & " WHERE accessno = '" & EscapeSql(ak.AccessNumber) & "' "

            My_EXECUTE(myCon, SqlCmd, "")
        Next

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Runs only when WSREC.PacsComplete is set. It asks PacsData, built from the same setting, for
    ''' orders reported complete and resolves each accession number to its ak key. It then updates
    ''' the ch, jy and gd05 state through GetMcAutoFromJy and ChUpdateFromMcAuto. SetComplete is
    ''' called only after an mcAuto was found and the update ran, so orders without an ak row, a
    ''' jyAuto or a jy link are never acknowledged to PacsData.
    ''' </summary>
    Private Sub PACSOrderComplete()
        If WSREC.PacsComplete Then
            Dim pData As New PacsData(PacsGubun)
            Dim orderList = pData.GetCompleteList()
            If orderList.Count = 0 Then Exit Sub
            For Each order In orderList
                ' A fresh AccessKey per order means a failed lookup never reuses the previous
                ' order's values.
                Dim orderAk As New AccessKey()
                If (GetValueFromAK(order.accessionNo, orderAk)) Then
                    Dim jyTbl = ""
                    Dim jinDB = ""
                    Dim mcAuto = GetMcAutoFromJy(orderAk, jyTbl, jinDB)
                    ' mcAuto is 0 for every skipped case of GetMcAutoFromJy, including the
                    ' kSetup11 "Y" setting, so those orders are left as they are.
                    If mcAuto > 0 Then
                        ChUpdateFromMcAuto(orderAk, mcAuto, jyTbl, jinDB)
                        ' Acknowledgement follows the update, using the key PacsData supplied with
                        ' the order.
                        pData.SetComplete(order.key)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Polls reportqueue rows with FLAG 'N' and READSTATUS 'C' in patid order, saves Conclusion and
    ''' ReadText, and sets FLAG to 'Y' by HISORDERID. Unlike most pollers it passes the orderqueue
    ''' exam date as ProDate and no pandokDate, so the report time is the server time. The ak fields
    ''' are copied untrimmed, so the visit-key comparison uses the raw values.
    ''' </summary>
    Private Sub PACSReportMAROTECH()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""
        Dim saveChk As Boolean = False

        ' Passed to PacsSave as Ymd, which becomes gd_jupymd of a new master.
        Dim accessDate As String = Format(Date.Today, "yyyyMMdd")

        sqlconmain = " SELECT * FROM reportqueue  "
        sqlconmain &= " WHERE FLAG = 'N' "
        sqlconmain &= " AND READSTATUS = 'C' "
        sqlconmain &= " ORDER BY patid ASC "
        PACSResult = My_SELECT(myCon, sqlconmain, "")
        Dim BR As BReportData
        Dim ak As AccessKey

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                saveChk = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = row1("HISORDERID") & ""

                ' The two parts are always joined with a line break, even when one of them is
                ' empty.
                BR.Result = Trim(row1("Conclusion") & "") & vbCrLf & Trim(row1("ReadText") & "")
                BR.Result = GetStr(BR.Result, 0)

                ' READDR1 goes through DocQuery's format test: a two-digit numeric code is
                ' searched exactly, while other values are searched as a code only because
                ' BR.DocName is blank.
                BR.PandokJinchal = row1("READDR1") & ""

                ' An accession number missing from orderqueue gives an empty ProDate, which leaves
                ' gd_cymd and bre_etc1 blank.
                Dim examDate As String = ExamDateSeek(ak.AccessNumber)
                SqlCmd = " SELECT * FROM ak "
                SqlCmd &= vbLf & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "'  "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = akTbl.Rows(0)("ak_saup") & ""
                    ak.Category = akTbl.Rows(0)("ak_weibgu") & ""
                    ak.Chart = akTbl.Rows(0)("ak_chart") & ""
                    ak.ExamType = akTbl.Rows(0)("ak_yuhyung") & ""
                    ak.Jinchal = akTbl.Rows(0)("ak_jinchal") & ""
                    ak.StudyDate = akTbl.Rows(0)("ak_ymd") & ""
                    ak.DupCount = akTbl.Rows(0)("ak_dup") & ""
                    ak.jrAuto = akTbl.Rows(0)("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0)("ak_jyauto")
                    ak.LinkNo = akTbl.Rows(0)("ak_linknumber") & ""

                    If Oldsaup <> ak.Saup _
                        Or OldWeibgu <> ak.Category _
                        Or OldChart <> ak.Chart _
                        Or OldYuhyng <> ak.ExamType _
                        Or OldYmd <> ak.StudyDate _
                        Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        saveChk = True
                    End If

                    PacsSave(accessDate, saveChk, examDate, ak, BR)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE reportqueue SET  " & vbNewLine
                SqlCmd &= " FLAG = 'Y' " & vbNewLine
                SqlCmd &= " WHERE HISORDERID = '" & EscapeSql(ak.AccessNumber) & "' "
                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Polls reportwl rows whose replica_dttm is 'A' through WSREC.DBDir, saves Conclusion and
    ''' report_text, and replaces replica_dttm with the current local time so the row leaves the
    ''' poll. The report time comes from CREATE_DTTM when Setup19 is "A" and from APPROVE_DTTM
    ''' otherwise. CREATOR_NAME is turned into a code with jinchalCodeSeekFromName. When no code is
    ''' found BR.DocName is still blank, so DocQuery falls back to the visit's ak_jinchal. ProDate
    ''' is passed empty.
    ''' </summary>
    Private Sub PACSReportINFINITY()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim Today As String = Format(Date.Now, "yyyyMMdd")
        SqlCmd = " SELECT * FROM reportwl  "
        SqlCmd &= " WHERE replica_dttm = 'A' "
        SqlCmd &= " ORDER BY exam_id ASC "
        PACSResult = My_SELECT(myCon, SqlCmd, WSREC.DBDir)
        If PACSResult.Rows.Count > 0 Then
            Dim BR = New BReportData
            Dim ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData

                Dim SaveDataExist As Boolean = False
                Dim appointDttm As String = Nothing
                ' This branch upper-cases and trims Setup19 itself, so "a" also selects
                ' CREATE_DTTM.
                If UCase(Trim(WSREC.Setup19)) = "A" Then
                    appointDttm = Trim(row1("CREATE_DTTM") & "")
                Else
                    appointDttm = Trim(row1("APPROVE_DTTM") & "")
                End If

                ' Conclusion and report_text are always joined with a line break, even when one is
                ' empty.
                BR.Result = Trim(row1("Conclusion") & "") & vbCrLf & Trim(row1("report_text") & "")
                BR.Result = GetStr(BR.Result, 0)

                Dim pandokDoctorId = Trim(row1("CREATOR_ID") & "")
                Dim pandokDocName = Trim(row1("CREATOR_NAME") & "")

                ak.AccessNumber = Trim(row1("exam_id") & "")
                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "'  "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = akTbl.Rows(0).Item("ak_saup") & ""
                    ak.Category = akTbl.Rows(0).Item("ak_weibgu") & ""
                    ak.Chart = akTbl.Rows(0).Item("ak_chart") & ""
                    ak.ExamType = akTbl.Rows(0).Item("ak_yuhyung") & ""
                    ak.Jinchal = akTbl.Rows(0).Item("ak_jinchal") & ""
                    ak.StudyDate = akTbl.Rows(0).Item("ak_ymd") & ""
                    ak.DupCount = akTbl.Rows(0).Item("ak_dup") & ""
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = akTbl.Rows(0).Item("ak_linknumber") & ""

                    If Oldsaup <> ak.Saup _
                        Or OldWeibgu <> ak.Category _
                        Or OldChart <> ak.Chart _
                        Or OldYuhyng <> ak.ExamType _
                        Or OldYmd <> ak.StudyDate _
                        Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' The code lookup is dated with the visit's study date, so a doctor whose
                    ' doctor_jungji has passed by then is not matched.
                    BR.PandokJinchal = jinchalCodeSeekFromName(pandokDocName, ak.StudyDate)
                    PacsSave(Today, SaveDataExist, "", ak, BR, appointDttm)
                End If
                akTbl.Dispose()
                SqlCmd = " UPDATE reportwl SET "
                ' The 14-character local timestamp replaces 'A', so the row is not polled again.
                SqlCmd = SqlCmd & vbCrLf & " replica_dttm = '" & Format(Date.Now, "yyyyMMddHHmmss") & "' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE exam_id = '" & EscapeSql(ak.AccessNumber) & "' "

                My_EXECUTE(myCon, SqlCmd, WSREC.DBDir)
            Next
        End If

        PACSResult.Dispose()

    End Sub

    ''' <summary>
    ''' Reads the same reportwl queue (replica_dttm 'A') through the default database rather than
    ''' WSREC.DBDir. It takes no doctor and no dates from the row: ProDate is empty and pandokDate
    ''' is omitted, so the server time is used, and DocQuery resolves the doctor from ak_jinchal.
    ''' replica_dttm is then set to the current local time.
    ''' </summary>
    Private Sub PACSReportTPluse()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""
        Dim readingdate As String

        Dim Today As String = Format(Date.Today, "yyyyMMdd")

        sqlconmain = " SELECT * FROM reportwl  "
        sqlconmain = sqlconmain & " WHERE replica_dttm = 'A' "
        sqlconmain = sqlconmain & " ORDER BY exam_id ASC "
        PACSResult = My_SELECT(myCon, sqlconmain, "")
        Dim BR As BReportData
        Dim ak As AccessKey
        Dim SaveDataExist As Boolean

        If PACSResult.Rows.Count > 0 Then
            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = Trim(row1("exam_id") & "")

                ' conclusion and report_text are always joined with a line break, even when one is
                ' empty.
                BR.Result = Trim(row1("conclusion") & "") & vbCrLf & Trim(row1("report_text") & "")
                BR.Result = GetStr(BR.Result, 0)

                BR.PandokJinchal = ""

                readingdate = ""

                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & vbLf & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "'  "
                akTbl = My_SELECT(myCon, SqlCmd, "")
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = akTbl.Rows(0).Item("ak_saup") & ""
                    ak.Category = akTbl.Rows(0).Item("ak_weibgu") & ""
                    ak.Chart = akTbl.Rows(0).Item("ak_chart") & ""
                    ak.ExamType = akTbl.Rows(0).Item("ak_yuhyung") & ""
                    ak.Jinchal = akTbl.Rows(0).Item("ak_jinchal") & ""
                    ak.StudyDate = akTbl.Rows(0).Item("ak_ymd") & ""
                    ak.DupCount = akTbl.Rows(0).Item("ak_dup") & ""
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = akTbl.Rows(0).Item("ak_linknumber") & ""

                    If Oldsaup <> ak.Saup _
                        Or OldWeibgu <> ak.Category _
                        Or OldChart <> ak.Chart _
                        Or OldYuhyng <> ak.ExamType _
                        Or OldYmd <> ak.StudyDate _
                        Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' readingdate is always empty here, so ProDate is blank for every row.
                    PacsSave(Today, SaveDataExist, readingdate, ak, BR)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE reportwl SET "
                SqlCmd = SqlCmd & vbCrLf & " replica_dttm = '" & Format(Date.Now, "yyyyMMddHHmmss") & "' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE exam_id = '" & EscapeSql(ak.AccessNumber) & "' "

                My_EXECUTE(myCon, SqlCmd, "")
            Next
        End If

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Polls report_inviz rows with OUTBOUND_COND 'NEW' through WSREC.DBDir, saves READING and
    ''' CONCLUSION, and passes APPROVE_DTTM as pandokDate with an empty ProDate. No doctor field is
    ''' read, so DocQuery falls back to ak_jinchal. The query has no ORDER BY, so rows of one visit
    ''' share a number only when the server returns them one after another.
    ''' </summary>
    Private Sub PACSReportUni()
        Dim PACSResult As DataTable

        Dim SqlCmd As String
        Dim sqlconmain As String
        Dim akTbl As DataTable

        Dim Oldsaup As String = ""
        Dim OldWeibgu As String = ""
        Dim OldChart As String = ""
        Dim OldYuhyng As String = ""
        Dim OldYmd As String = ""
        Dim OldJinchal As String = ""

        Dim today As String = Format(Date.Today, "yyyyMMdd")

        sqlconmain = " SELECT * FROM report_inviz  "
        sqlconmain = sqlconmain & " WHERE OUTBOUND_COND = 'NEW' "
        PACSResult = My_SELECT(myCon, sqlconmain, "")

        If PACSResult.Rows.Count > 0 Then
            Dim BR As BReportData
            Dim ak As AccessKey
            Dim SaveDataExist As Boolean

            ak = New AccessKey
            For Each row1 As DataRow In PACSResult.Rows
                BR = New BReportData
                SaveDataExist = False

                ak.AccessNumber = ""
                BR.Result = ""
                BR.PandokJinchal = ""

                ak.AccessNumber = Trim(row1("ACN_NO") & "")
                BR.Result = Trim(row1("READING") & "") & vbCrLf & Trim(row1("CONCLUSION") & "")
                BR.Result = GetStr(BR.Result, 0)

                Dim APPROVE_DTTM As String = Trim(row1("APPROVE_DTTM") & "")

                SqlCmd = " SELECT * FROM ak "
                SqlCmd = SqlCmd & vbLf & " WHERE ak_accessnumber = '" & EscapeSql(ak.AccessNumber) & "'  "
                ' Unlike most pollers, the ak lookup here also reads through WSREC.DBDir.
                akTbl = My_SELECT(myCon, SqlCmd, WSREC.DBDir)
                If akTbl.Rows.Count > 0 Then
                    ak.Saup = akTbl.Rows(0).Item("ak_saup") & ""
                    ak.Category = akTbl.Rows(0).Item("ak_weibgu") & ""
                    ak.Chart = akTbl.Rows(0).Item("ak_chart") & ""
                    ak.ExamType = akTbl.Rows(0).Item("ak_yuhyung") & ""
                    ak.Jinchal = akTbl.Rows(0).Item("ak_jinchal") & ""
                    ak.StudyDate = akTbl.Rows(0).Item("ak_ymd") & ""
                    ak.DupCount = akTbl.Rows(0).Item("ak_dup") & ""
                    ak.jrAuto = akTbl.Rows(0).Item("ak_jrauto")
                    ak.jyAuto = akTbl.Rows(0).Item("ak_jyauto")
                    ak.LinkNo = akTbl.Rows(0).Item("ak_linknumber") & ""

                    If Oldsaup <> ak.Saup _
            Or OldWeibgu <> ak.Category _
            Or OldChart <> ak.Chart _
            Or OldYuhyng <> ak.ExamType _
            Or OldYmd <> ak.StudyDate _
            Or OldJinchal <> ak.Jinchal Then
                        Oldsaup = ak.Saup
                        OldWeibgu = ak.Category
                        OldChart = ak.Chart
                        OldYuhyng = ak.ExamType
                        OldYmd = ak.StudyDate
                        OldJinchal = ak.Jinchal
                        BR.Num = MaxYearNo(ak)
                        SaveDataExist = True
                    End If

                    ' APPROVE_DTTM supplies the report time only when it is exactly 14 characters;
                    ' any non-blank value still supplies the date.
                    PacsSave(today, SaveDataExist, "", ak, BR, APPROVE_DTTM)
                End If
                akTbl = Nothing

                SqlCmd = " UPDATE report_inviz SET "
                ' OUTBOUND_COND changes from 'NEW' to a 14-character local timestamp, which takes
                ' the row out of the poll.
                SqlCmd = SqlCmd & vbCrLf & " OUTBOUND_COND = '" & Format(Date.Now, "yyyyMMddHHmmss") & "' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE ACN_NO = '" & EscapeSql(ak.AccessNumber) & "' "
                My_EXECUTE(myCon, SqlCmd, WSREC.DBDir)
            Next
        End If

        PACSResult = Nothing

    End Sub

    ''' <summary>
    ''' Reads unread report models from OrderTableRepository, looks up each accession number with
    ''' AkRepository and saves the report through PacsSave. ApproveDate is passed as ProDate and
    ''' ApproveDate &amp; ApproveTime as pandokDate. Every unread entry is marked read afterwards,
    ''' whether or not an ak model was found.
    ''' </summary>
    Private Sub PACSReportHealthHub()
        Dim unreadList = OrderTableRepository.GetUnreadModels()
        If unreadList.Count = 0 Then
            Exit Sub
        End If

        Dim today = DateTime.Now.ToString("yyyyMMdd")

        ' The first report is compared against this empty key, so it always starts a new report
        ' number.
        Dim oldAKey = New AccessKey()
        For Each unread In unreadList
            Dim akModel = AkRepository.GetModel(unread.AccessionNumber)
            If akModel IsNot Nothing Then
                Dim currentAKey = New AccessKey(akModel)
                Dim reportData = New BReportData()
                reportData.Result = unread.Report

                ' EqualsKey replaces the six-field comparison of the other pollers; oldAKey moves
                ' forward only when the key changes.
                Dim savedataExist = (currentAKey.EqualsKey(oldAKey) = False)
                If savedataExist Then
                    oldAKey = currentAKey
                    reportData.Num = MaxYearNo(currentAKey)
                End If
                ' The report text reaches PacsSave unprocessed; PacsSave applies GetStr and SqlStr
                ' when it builds the stored text.
                PacsSave(today, savedataExist, unread.ApproveDate, currentAKey, reportData, unread.ApproveDate & unread.ApproveTime)
            End If
            ' Runs for every unread entry, so an accession number without an ak model is not
            ' offered again.
            OrderTableRepository.UpdateToRead(unread.Id)
        Next
    End Sub

    ''' <summary>
    ''' When the KHealth list entry is enabled, stores a copy of the final report through
    ''' KHealthReportRepository. The organisation id comes from the site entry selected by
    ''' Val(gd.Saup). The date and time are characters 1-8 and 9-14 of pandokDate, and the status is
    ''' always "final". PacsSave calls this after BR.Result has been prefixed with the bracketed
    ''' exam name and processed by GetStr and SqlStr, and after DocQuery, so ReportDoctor is the
    ''' resolved name. pandokDate is never blank here, because PacsSave has filled it with the
    ''' server time if needed.
    ''' </summary>
    Private Sub SaveKHealthReport(gd As GdData, ak As AccessKey, br As BReportData, pandokDate As String)
        If BaseListData.KHealth.사용여부 = False Then Exit Sub
        ' A pandokDate shorter than 14 characters gives a short or empty ReportTime, since Mid
        ' returns only what exists.
        KHealthReportRepository.Save(New KHealthReportModel() With {
            .OrganizationId = WKSREC(CInt(Val(gd.Saup))).Yoyangno,
            .PatientId = gd.Chart,
            .AccessionNumber = ak.AccessNumber,
            .ReportDoctor = br.DocName,
            .ReportDate = Left(pandokDate, 8),
            .ReportTime = Mid(pandokDate, 9, 6),
            .ReportStatus = "final",
            .Conclusion = br.Result
        })
    End Sub

    ''' <summary>
    ''' Stores one report for one exam of a visit, and only when the study month's ch table holds a
    ''' live row for the visit key and Ak.jyAuto; otherwise nothing is written. For the first exam
    ''' of a visit (saveChk True) it creates the gd09 master if missing. It then resolves the doctor
    ''' with DocQuery and reuses the visit's stored bre_num when one exists. It inserts or updates
    ''' the breport row for this jyAuto and writes the number into the ch rows with ch_savechk '1'.
    ''' Ymd becomes the master's acceptance date, ProDate goes to gd_cymd and bre_etc1, and
    ''' pandokDate drives the report date and time.
    ''' </summary>
    Private Sub PacsSave(ByVal Ymd As String, ByVal saveChk As Boolean, ByVal ProDate As String, ByVal Ak As AccessKey, ByVal BR As BReportData, Optional pandokDate As String = Nothing)
        '판독 결과 저장
        Dim SqlCmd As String
        Dim ChartTbl As DataTable
        Dim bretbl As DataTable

        ' sTime is used as a 14-character date-time: the first eight characters are the date, and
        ' characters 9 onward the time.
        Dim sTime As String = ServerTimeSeek()
        Dim pandokTime As String

        ' The time is taken from pandokDate only when it has exactly 14 characters. For Nothing,
        ' the null-conditional comparison is not True, so the server time is used. An
        ' eight-character pandokDate likewise gives the server's HHmmss.
        If pandokDate?.Length = 14 Then
            pandokTime = EscapeSql(Mid(pandokDate, 9, 6))
        Else
            pandokTime = EscapeSql(Mid(sTime, 9, 6))
        End If

        ' A non-blank pandokDate also replaces sTime, so later dates taken from sTime
        ' (bre_balhangymd, bre_etc2, bre_etc3) come from the source system. For example, an
        ' eight-character pandokDate gives bre_balhangymd from those eight characters and an empty
        ' bre_etc3. A blank pandokDate is replaced with the server time, which SaveKHealthReport
        ' then receives.
        If String.IsNullOrWhiteSpace(pandokDate) Then
            pandokDate = sTime
        Else
            sTime = pandokDate
        End If

        ' The ch table of the study month holds the exam rows; matching on jyAuto as well ties the
        ' report to one exam of the visit.
        SqlCmd = " SELECT ch_auto, ch_yscode, ch_myung, ch_gubun FROM ch" & Left$(Ak.StudyDate, 6)
        SqlCmd = SqlCmd & vbLf & " WHERE ch_saup = '" & Ak.Saup & "' "
        SqlCmd = SqlCmd & vbLf & " AND ch_weibgu =  '" & Ak.Category & "' "
        SqlCmd = SqlCmd & vbLf & " AND ch_chart =  '" & Ak.Chart & "' "
        SqlCmd = SqlCmd & vbLf & " AND ch_yuhyung = '" & Ak.ExamType & "' "
        SqlCmd = SqlCmd & vbLf & " AND ch_jinchal = '" & Ak.Jinchal & "' "
        SqlCmd = SqlCmd & vbLf & " AND ch_ymd = '" & Ak.StudyDate & "'  "
        SqlCmd = SqlCmd & vbLf & " AND ch_jyauto =  " & Ak.jyAuto & " "
        SqlCmd = SqlCmd & vbLf & " AND ch_dc <> '1' "

        ChartTbl = My_SELECT(myCon, SqlCmd, "")
        ' Only the first ch row's ch_gubun, ch_yscode and ch_myung are used, and the final ch
        ' update is limited to rows with that ch_gubun.
        If ChartTbl.Rows.Count > 0 Then
            Dim PranGd As New GdData
            PranGd.Auto = 0
            PranGd.jrAuto = Ak.jrAuto
            PranGd.Saup = Ak.Saup
            PranGd.Weibgu = Ak.Category
            PranGd.Chart = Ak.Chart
            PranGd.Yuhyung = Ak.ExamType
            PranGd.Jinchal = Ak.Jinchal
            PranGd.Ymd = Ak.StudyDate
            PranGd.Gubun = Trim(ChartTbl.Rows(0).Item("ch_gubun") & "")

            BR.YsCode = Trim(ChartTbl.Rows(0).Item("ch_yscode") & "")
            ' BR.Myung is processed by SqlStr here and then placed into breport as it is, both as
            ' bre_myung and in the heading of bre_result.
            BR.Myung = SqlStr(Trim(ChartTbl.Rows(0).Item("ch_myung") & ""), 0)
            ' 환자인적사항
            injukSeek(PranGd.Chart, PranGd.Ymd, BR.Suname, BR.Jumin, BR.Post, BR.Juso, BR.Tel, PranGd.Nai, PranGd.Sex, PranGd.BirthDay)
            ' saveChk comes from the caller's visit-key tracking, so within one run only the first
            ' exam of a visit may create a master.
            If saveChk Then
                If Trim(PranGd.Weibgu) = "1" Then
                    ' gd_bscode is looked up only for Weibgu "1"; for other values it keeps
                    ' PranGd's initial value.
                    ItChk(PranGd.Chart, PranGd.BsCode)
                End If

                ' 해당 Gd Pass
                If Not GdExist(PranGd.Auto, PranGd.Saup, PranGd.Weibgu, PranGd.Chart, PranGd.Yuhyung, PranGd.Jinchal, PranGd.Ymd) Then
                    ' 해당 GD 테이블에 Master Record Insert
                    SqlCmd = " REPLACE INTO Gd09 "
                    ' The new master gets gd_auto NULL, gd_gubun and gd_sebugubun '09', gd_chk
                    ' '1', and gd_jupchk '1'. Its gd_time, gd_juptime and gd_ctime are pandokTime,
                    ' gd_jupymd is Ymd and gd_cymd is ProDate, and gd_okchk is '2'. gd_indate
                    ' comes from the database clock, and the patient fields come from injukSeek
                    ' and NaiQuery.
                    SqlCmd = SqlCmd & vbCrLf & " ( gd_auto, gd_jrauto, gd_saup, gd_weibgu, gd_chart, gd_yuhyung, gd_jinchal, gd_ymd, gd_time, gd_gubun, gd_sebugubun, gd_chk, gd_jupymd, gd_juptime, gd_jupchk, gd_cymd, gd_ctime, "
                    SqlCmd = SqlCmd & vbCrLf & " gd_suname, gd_jumin, gd_birthday, gd_sex, gd_nai, gd_bscode, gd_erchk, gd_spchk, gd_snchk, gd_techk, gd_okchk, gd_chamgo, gd_jinryochk, gd_username, gd_jusername, gd_cusername, "
                    SqlCmd = SqlCmd & vbCrLf & " gd_etc1, gd_etc2, gd_etc3, gd_etc4, gd_etc5, gd_dc, gd_progress, gd_progressrtf, gd_indate, gd_acdate, gd_opdate, gd_acuser, gd_opuser, gd_acsign, gd_opsign, gd_accert, gd_opcert, "
                    SqlCmd = SqlCmd & vbCrLf & " gd_etc6, gd_etc7, gd_etc8, gd_etc9, gd_etc10 ) "
                    SqlCmd = SqlCmd & vbCrLf & " VALUES ( "
                    SqlCmd = SqlCmd & vbCrLf & " NULL, " & PranGd.jrAuto & ", '" & PranGd.Saup & "', '" & PranGd.Weibgu & "', '" & PranGd.Chart & "', '" & PranGd.Yuhyung & "', '" & PranGd.Jinchal & "', '" & PranGd.Ymd & "', '" & pandokTime & "', '" & "09" & "', '" & "09" & "', '" & "1" & "', "
                    SqlCmd = SqlCmd & vbCrLf & " '" & Ymd & "', '" & pandokTime & "', '1', '" & EscapeSql(ProDate) & "', '" & pandokTime & "', '" & EscapeSql(BR.Suname) & "', '', '" & PranGd.BirthDay & "', '" & PranGd.Sex & "', '" & PranGd.Nai & "', '" & PranGd.BsCode & "', "
                    SqlCmd = SqlCmd & vbCrLf & " '0', '0', '0', '0', '2', '', '0', '', '', '', '', '', '', '', '', '0', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', '', '', NULL, NULL, '', '', '', '', '', '', '' ) "

                    My_EXECUTE(myCon, SqlCmd, "")
                    ' Re-reads gd09 to put the gd_auto of the row just written into PranGd.Auto,
                    ' which becomes bre_gdauto below.
                    GdExist(PranGd.Auto, PranGd.Saup, PranGd.Weibgu, PranGd.Chart, PranGd.Yuhyung, PranGd.Jinchal, PranGd.Ymd)
                End If
            Else
                ' A later exam of the same visit takes the master record that the first one wrote.
                GdExist(PranGd.Auto, PranGd.Saup, PranGd.Weibgu, PranGd.Chart, PranGd.Yuhyung, PranGd.Jinchal, PranGd.Ymd)
            End If

            '판독의 조회
            DocQuery(Ak, BR)

            ' 판독 번호
            SqlCmd = " SELECT bre_num FROM breport   "
            ' Any live breport row of the visit, whatever its jyAuto, supplies bre_num, so all
            ' exams of a visit and any repeated delivery share one number. For a later exam with
            ' saveChk False this is the only place BR.Num is set.
            SqlCmd = SqlCmd & " WHERE bre_saup = '" & PranGd.Saup & "' "
            SqlCmd = SqlCmd & " AND bre_weibgu = '" & PranGd.Weibgu & "' "
            SqlCmd = SqlCmd & " AND bre_jinchal = '" & PranGd.Jinchal & "' "
            SqlCmd = SqlCmd & " AND bre_chart = '" & PranGd.Chart & "' "
            SqlCmd = SqlCmd & " AND bre_yuhyung = '" & PranGd.Yuhyung & "' "
            SqlCmd = SqlCmd & " AND bre_ymd = '" & PranGd.Ymd & "' "
            SqlCmd = SqlCmd & " AND bre_dc <> '1' "

            bretbl = My_SELECT(myCon, SqlCmd, "")
            If bretbl.Rows.Count > 0 Then
                BR.Num = Trim(bretbl.Rows(0).Item("bre_num") & "")
            End If
            bretbl = Nothing

            ' The stored text is the exam name in brackets, a line break, then the result after
            ' GetStr and SqlStr.
            BR.Result = "【 " & BR.Myung & " 】" & vbCrLf & SqlStr(GetStr(BR.Result, 0), 0)
            SaveKHealthReport(PranGd, Ak, BR, pandokDate)

            SqlCmd = " SELECT bre_auto FROM breport "
            SqlCmd = SqlCmd & " WHERE bre_saup = '" & PranGd.Saup & "' "
            SqlCmd = SqlCmd & " AND bre_weibgu = '" & PranGd.Weibgu & "' "
            SqlCmd = SqlCmd & " AND bre_jinchal = '" & PranGd.Jinchal & "' "
            SqlCmd = SqlCmd & " AND bre_chart = '" & PranGd.Chart & "' "
            SqlCmd = SqlCmd & " AND bre_yuhyung = '" & PranGd.Yuhyung & "' "
            SqlCmd = SqlCmd & " AND bre_ymd = '" & PranGd.Ymd & "' "
            SqlCmd = SqlCmd & " AND bre_jyauto = " & Ak.jyAuto & " "
            SqlCmd = SqlCmd & " AND bre_dc <> '1' "

            bretbl = My_SELECT(myCon, SqlCmd, "")
            ' One breport row per exam: no live row for this jyAuto means insert, and an existing
            ' one is updated by bre_auto.
            If bretbl.Rows.Count = 0 Then
                ' breport insert
                SqlCmd = " REPLACE INTO breport "
                SqlCmd = SqlCmd & vbCrLf & " ( bre_auto, bre_gdauto, bre_jrauto, bre_jyauto, bre_num, bre_saup, bre_weibgu, bre_chart, bre_yuhyung, bre_jinchal, bre_ymd, bre_gubun, bre_sebugubun, bre_dup, bre_yscode, bre_myung, "
                SqlCmd = SqlCmd & vbCrLf & " bre_suname, bre_jumin, bre_tel, bre_post, bre_juso, bre_result, bre_balhangymd, bre_pandokjinchal, bre_meonheo, bre_docname, bre_username, bre_etc1, bre_etc2, bre_etc3, bre_etc4, bre_etc5, "
                SqlCmd = SqlCmd & vbCrLf & " bre_dc, bre_indate, bre_opdate, bre_opuser, bre_opsign, bre_opcert ) "
                SqlCmd = SqlCmd & vbCrLf & " VALUES ( "
                ' bre_gdauto is PranGd.Auto, which is 0 when no master was found, and bre_dup is
                ' Ak.DupCount written without quotes.
                SqlCmd = SqlCmd & vbCrLf & " NULL, " & PranGd.Auto & ", " & PranGd.jrAuto & ", " & Ak.jyAuto & ", '" & BR.Num & "', '" & PranGd.Saup & "', '" & PranGd.Weibgu & "', "
                SqlCmd = SqlCmd & vbCrLf & " '" & PranGd.Chart & "', '" & PranGd.Yuhyung & "', '" & PranGd.Jinchal & "', '" & PranGd.Ymd & "', '" & "09" & "', '" & "09" & "', " & Ak.DupCount & ", '" & BR.YsCode & "', "
                SqlCmd = SqlCmd & vbCrLf & " '" & BR.Myung & "', '" & EscapeSql(BR.Suname) & "', '', '" & EscapeSql(BR.Tel) & "', '" & EscapeSql(BR.Post) & "', '" & EscapeSql(BR.Juso) & "', "
                ' bre_balhangymd and bre_etc2 take the date part of sTime, and bre_etc3 takes
                ' Mid(sTime, 9, 4), the hours and minutes.
                SqlCmd = SqlCmd & vbCrLf & " '" & BR.Result & "', '" & EscapeSql(Left$(sTime, 8)) & "', '" & EscapeSql(BR.PandokJinchal) & "', '" & EscapeSql(BR.Menheo) & "', '" & EscapeSql(BR.DocName) & "', ' ', "
                SqlCmd = SqlCmd & vbCrLf & " '" & EscapeSql(ProDate) & "', '" & EscapeSql(Left$(sTime, 8)) & "', '" & EscapeSql(Mid(sTime, 9, 4)) & "', '', '', '0', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', NULL, '' ) "

                My_EXECUTE(myCon, SqlCmd, "")

            Else
                BR.Auto = bretbl.Rows(0).Item("bre_auto")
                SqlCmd = " UPDATE breport SET "
                ' Only settings "4" and "H" refresh the issue date and bre_etc2/bre_etc3 on an
                ' update. For other settings the first delivery's dates stay, while the text,
                ' doctor fields and bre_etc1 are replaced.
                Select Case UCase(Trim(WSREC.Setup19))
                    Case "4", "H"
                        SqlCmd = SqlCmd & vbCrLf & " bre_balhangymd = '" & EscapeSql(Left$(sTime, 8)) & "', "
                        SqlCmd = SqlCmd & vbCrLf & " bre_etc2 = '" & EscapeSql(Left$(sTime, 8)) & "', "
                        SqlCmd = SqlCmd & vbCrLf & " bre_etc3 = '" & EscapeSql(Mid(sTime, 9, 4)) & "', "
                End Select
                SqlCmd = SqlCmd & vbCrLf & " bre_result = '" & BR.Result & "', "
                SqlCmd = SqlCmd & vbCrLf & " bre_pandokjinchal = '" & EscapeSql(BR.PandokJinchal) & "', "
                SqlCmd = SqlCmd & vbCrLf & " bre_meonheo = '" & EscapeSql(BR.Menheo) & "', "
                SqlCmd = SqlCmd & vbCrLf & " bre_docname = '" & EscapeSql(BR.DocName) & "', "
                SqlCmd = SqlCmd & vbCrLf & " bre_etc1 = '" & EscapeSql(ProDate) & "' "
                SqlCmd = SqlCmd & vbCrLf & " WHERE bre_auto = " & BR.Auto & " "

                My_EXECUTE(myCon, SqlCmd, "")
            End If
            bretbl = Nothing

            ' 차트에 결과 입력
            SqlCmd = " UPDATE  ch" & Left$(PranGd.Ymd, 6) & "  SET  "
            ' Every live ch row of this exam with the first row's ch_gubun gets the report number,
            ' and ch_savechk '1' shows the report was saved.
            SqlCmd = SqlCmd & vbCrLf & " ch_submyung   = '" & BR.Num & "', "
            SqlCmd = SqlCmd & vbCrLf & " ch_savechk = '1' "
            SqlCmd = SqlCmd & vbCrLf & " WHERE ch_saup = '" & PranGd.Saup & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_weibgu =  '" & PranGd.Weibgu & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_chart =  '" & PranGd.Chart & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_yuhyung = '" & PranGd.Yuhyung & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_jinchal = '" & PranGd.Jinchal & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_ymd = '" & PranGd.Ymd & "'  "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_gubun =  '" & PranGd.Gubun & "' "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_jyauto =  " & Ak.jyAuto & " "
            SqlCmd = SqlCmd & vbCrLf & " AND ch_dc <> '1' "

            My_EXECUTE(myCon, SqlCmd, "")
        End If

        ChartTbl = Nothing
    End Sub

    ''' <summary>
    ''' Entry point that picks one poller by PacsGubun. Settings "3", "A", "B", "C", "I", "J", "L"
    ''' and "G" first acknowledge completed orders through PACSOrderComplete and then read reports.
    ''' Values not listed, including Nothing, do nothing.
    ''' </summary>
    Public Sub Run()
        Select Case PacsGubun
            Case "1", "5", "6", "E" : PACSReportPACSPLUS()
            Case "2" : PACSReportMAROTECH()
            Case "3", "A", "B", "C", "I", "J", "L"
                PACSOrderComplete()
                PACSReportINFINITY()
            Case "4" : PACSReportTECHHEIM()
            Case "7" : PACSReportIVIEW()

            Case "8" : PACSReportCLIT()
            Case "9" : PACSReportRAYPAX()
            Case "D" : PACSReportMEDPAX()
            Case "F" : PACSReportZeroPACS()
            Case "G"
                PACSOrderComplete()
                PACSReportZettaPACS()
            Case "H" : PACSReportEMTech()
            Case "K" : PACSReportUni()
            Case "M" : PACSReportHealthHub()
        End Select
    End Sub
End Class
