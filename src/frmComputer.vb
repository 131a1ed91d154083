' Maintains the computer table through one form that lists every row in the Spr grid and edits one
' row at a time. Double-clicking a grid row, or pressing Enter in txtName, calls computerSeek,
' which splits the stored computer_bigo code across CmbBu and up to three sub combos. The sub
' combos depend on the first two characters of CmbBu: "06" fills cmbSub1 from the doctor table,
' "11" fills all three from bsbase, and any other code disables them. btnSave checks the input,
' packs the codes back into one string and writes the row with REPLACE INTO. btnSave and btnDelete
' then reload the grid and clear the inputs.
Option Explicit On

Imports pelnodexModCommon.modCommon

''' <summary>
''' The lookups build SQL text through SqlText and run it through My_SELECT or My_EXECUTE on the
''' shared myCon connection.
''' </summary>
Public Class frmComputer
    Private Sub CmbBu_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbBu.SelectedIndexChanged
        ' Only the leading two characters are used, so a list entry such as "110 name" gives "11".
        Dim Bu As String = Strings.Left(CmbBu.Text, 2)
        '필드 클리어
        cmbSub1.Text = ""
        cmbSub2.Text = ""
        cmbSub3.Text = ""
        cmbSub2.Visible = False
        cmbSub3.Visible = False

        '부서 상태에 따른 초기화
        If Trim(Bu) = "11" Or Trim(Bu) = "06" Then
            ' The sub combos were already cleared and hidden above, so each branch only shows and
            ' fills what its code needs.
            cmbSub1.Enabled = True
            If Trim(Bu) = "06" Then
                JinchalLoad()
            ElseIf Trim(Bu) = "11" Then
                cmbSub2.Visible = True
                cmbSub3.Visible = True
                ByungDongLoad()
            End If
        Else
            ' The text of cmbSub1 is already empty here, so btnSave stores no sub code for these
            ' CmbBu values.
            cmbSub1.Enabled = False
        End If
    End Sub

    Private Sub CmbBu_Enter(sender As Object, e As EventArgs) Handles CmbBu.Enter
        ' Selecting the whole text on entry lets typing replace the old value instead of adding to
        ' it.
        CmbBu.SelectionStart = 0
        CmbBu.SelectionLength = CmbBu.Text.Length
    End Sub


    Private Sub CmbBu_KeyDown(sender As Object, e As KeyEventArgs) Handles CmbBu.KeyDown
        ' Enter and Down move focus to the next control in tab order, and Up moves back with
        ' Shift+Tab. The other key handlers on this form do the same.
        Select Case e.KeyCode
            Case Keys.Enter
                SendKeys.Send("{TAB}")
            Case Keys.Up
                SendKeys.Send("+{TAB}")
            Case Keys.Down
                SendKeys.Send("{TAB}")
        End Select
    End Sub

    Private Sub cmbSubEnter(sender As Object, e As EventArgs) Handles cmbSub1.Enter, cmbSub2.Enter, cmbSub3.Enter
        ' sender is late-bound, which works because every control this handler is attached to is a
        ' ComboBox with SelectionStart and SelectionLength.
        sender.SelectionStart = 0
        sender.SelectionLength = sender.Text.Length
    End Sub

    Private Sub cmbSub_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbSub1.KeyDown, cmbSub2.KeyDown, cmbSub3.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                SendKeys.Send("{TAB}")
            Case Keys.Up
                SendKeys.Send("+{TAB}")
            Case Keys.Down
                SendKeys.Send("{TAB}")
        End Select
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Clear()
        txtName.Focus()
    End Sub

    ''' <summary>
    ''' Deletes the row whose computer_name equals the trimmed text. txtName_Leave upper-cases the
    ''' box when focus leaves it, and btnSave stores names in upper case.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim Strsql As String
        Dim cName As String = Trim(txtName.Text)

        If Trim(cName) = "" Then
            MsgBox("컴퓨터이름을 입력하시오...", MsgBoxStyle.Information, "샘 플 정 보 (주)")
            txtName.Focus()
            Exit Sub
        End If
        If MsgBox("삭제하시겠습니까?", MsgBoxStyle.OkCancel, "샘 플 정 보 (주)") = MsgBoxResult.Ok Then
            Strsql = " DELETE FROM computer "
            Strsql &= vbCrLf & " WHERE computer_name = '" & SqlText(cName) & "' "
            My_EXECUTE(myCon, Strsql, "")

            ' The grid is reloaded before Clear, so the deleted computer disappears from Spr while
            ' the inputs are emptied.
            computerLoad()
            Clear()
        End If
        txtName.Focus()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the form, collects the version values, and writes one row. Any failed check shows
    ''' a message, moves focus to the offending control and writes nothing.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim Strsql As String
        Dim cName As String = ""
        Dim cUName As String = ""
        Dim cBu As String = ""
        Dim cSub() As String
        Dim cIP As String = ""
        Dim cLastTime As String = ""
        Dim BuildVersion As String = ""
        Dim WinVersion As String = ""
        Dim VersionName As String = ""
        Dim FrameWorkVersion As String
        ' The check box becomes the literal "1" or "0" stored in computer_excludingmessages, which
        ' computerSeek reads back.
        Dim excludingMessages As String = If(chkIsMessages.Checked = True, "1", "0")

        cName = Trim(txtName.Text)
        If Trim(cName) = "" Then
            Msg("컴퓨터이름을 입력하시오...", MessageBoxButtons.OK, 1, "")
            txtName.Focus()
            Exit Sub
        End If
        ' Names are stored in upper case, which is also the form compared with COMNAME below.
        cName = UCase(cName)

        cUName = TxtUName.Text.Trim()

        cBu = Strings.Left(CmbBu.Text, 2)

        ReDim Preserve cSub(2)
        cSub(0) = Strings.Left(cmbSub1.Text, 2)
        cSub(1) = Strings.Left(cmbSub2.Text, 2)
        cSub(2) = Strings.Left(cmbSub3.Text, 2)

        '세부부서 체크
        For i As Integer = 0 To 1
            ' Blank slots are skipped, and each filled slot is compared with every later one:
            ' (0,1), (0,2) and (1,2). For example, "03", "" and "03" fails on the pair (0,2),
            ' while "03", "" and "" passes.
            If Trim(cSub(i)) <> "" Then
                For j As Integer = i + 1 To 2
                    If Trim(cSub(j)) <> "" Then
                        If Trim(cSub(i)) = Trim(cSub(j)) Then
                            Msg("세부부서가 중복됩니다.!!", MessageBoxButtons.OK, 1, "")
                            cmbSub1.Focus()
                            Exit Sub
                        End If
                    End If
                Next
            End If
        Next

        '컴퓨터 IP설정
        cIP = Trim(txtIP.Text)

        Dim cMacAddress As String = ""

        ' An empty IP skips all checks, and cMacAddress then stays "".
        If Trim(cIP) <> "" Then
            ' Removing the dots first rejects any letter or other symbol. For example, "10.0.0.x"
            ' becomes "1000x", which is not numeric.
            If IsNumeric(Replace(cIP, ".", "")) = False Then
                Msg("아이피는 숫자로만 입력하여야 합니다.!!", MessageBoxButtons.OK, 1, "")
                txtIP.Focus()
                Exit Sub
            Else
                Dim ipParts() As String = Split(cIP, ".")
                ' Split must give exactly four parts. "10.0.0" gives UBound 2 and is rejected.
                If UBound(ipParts) <> 3 Then
                    Msg("아이피는 입력형식이 맞지 않습니다.!!", MessageBoxButtons.OK, 1, "")
                    txtIP.Focus()
                    Exit Sub
                End If
                ' Each part is checked again because "1..2.3" passes the dot-free test as "123"
                ' but splits into four parts with one empty part, and IsNumeric("") is False.
                For i As Integer = 0 To 3
                    If IsNumeric(ipParts(i)) = False Then
                        MsgBox("아이피는 숫자로만 입력하여야 합니다.!!")
                        txtIP.Focus()
                        Exit Sub
                    Else
                        If (Val(ipParts(i)) < 0) Or (Val(ipParts(i)) > 254) Then
                            MsgBox("아이피는 1~254사이의 숫자로만 입력하여야 합니다.!!")
                            txtIP.Focus()
                            Exit Sub
                        End If
                    End If
                Next
            End If

            'HTS 에서 MACAddress 받아오도록 수정
            cMacAddress = getMACAddressFromIP(cIP)

        End If
        '최종접속시간 설정
        cLastTime = Replace(Replace(Replace(lblLastTime.Text, "-", ""), ":", ""), " ", "")
        ' lblLastTime has had "-", ":" and spaces removed above, so "YYYY-MM-DD hh:mm:ss" is
        ' stored as "YYYYMMDDhhmmss". The version values are this computer's own only when
        ' txtName names it; another computer's row keeps the versions it has stored.
        If cName = COMNAME Then
            ' For the local computer the values come from the running system: the Windows value is
            ' returned, and the build and version name come back through the ByRef arguments.
            WinVersion = modMe.getWindowsVersionDetail("", "", BuildVersion, VersionName)
            FrameWorkVersion = pelnodexModCommon.CsWindow.FrameWork.GetVersionText(True)
        Else
            ' The reader is closed by its Using block before My_EXECUTE runs, because MySql.Data
            ' allows only one open reader per connection. When no row matches, FrameWorkVersion
            ' stays Nothing and the other three stay "".
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT computer_winversion, computer_framework, computer_buildversion, computer_versionname FROM computer WHERE computer_name = @name", myCon)
                cmd.Parameters.AddWithValue("@name", cName)
                Using rd = cmd.ExecuteReader()
                    ' rd(n) & "" turns a database NULL into "", so a NULL column stores back as an
                    ' empty string.
                    If rd.Read() Then WinVersion = rd(0) & "" : FrameWorkVersion = rd(1) & "" : BuildVersion = rd(2) & "" : VersionName = rd(3) & ""
                End Using
            End Using
        End If

        ' MySQL REPLACE INTO first deletes any existing row with the same primary or unique key
        ' value and then inserts, so every listed column is rewritten, including ones the form
        ' does not edit.
        Strsql = " REPLACE INTO computer "
        ' This column order must match the VALUES list below. computer_winversion gets
        ' WinVersion, computer_buildversion gets BuildVersion, computer_versionname gets
        ' VersionName, and computer_port and computer_etc3 get ''.
        Strsql &= vbCrLf & " ( computer_name, computer_uname, computer_bigo, computer_ip, computer_port, computer_etc1, computer_etc2, computer_etc3, computer_winversion, computer_framework, computer_buildversion, computer_versionname, computer_excludingmessages ) "
        Strsql &= vbCrLf & " VALUES ( "
        ' computer_bigo is the two-character department code followed by up to three two-character
        ' sub codes. For example, "11" & "03" & "05" & "" gives "110305". The first two sub codes
        ' are padded to two characters, so "11" & "" & "05" gives "11  05" and the later code
        ' keeps its place when it is read back by position.
        Strsql &= String.Format("{0} '{1}', '{2}', '{3}{4,-2}{5,-2}{6}', '{7}', '', '{8}', '{9}', '', '{10}', '{11}', '{12}', ", vbCrLf, SqlText(cName), SqlText(cUName), SqlText(cBu), SqlText(cSub(0)), SqlText(cSub(1)), SqlText(cSub(2)), SqlText(cIP), SqlText(cLastTime), SqlText(cMacAddress), SqlText(WinVersion), SqlText(FrameWorkVersion), SqlText(BuildVersion))
        ' computer_etc1 receives cLastTime and computer_etc2 receives the MAC address.
        ' computerSeek and computerLoad read those same columns back as the last time and the MAC
        ' address.
        Strsql &= String.Format("{0} '{1}', '{2}' ) ", vbCrLf, SqlText(VersionName), excludingMessages)
        My_EXECUTE(myCon, Strsql, "")

        ' Clear runs before computerLoad and ComNameSeek, so the inputs are empty while the grid
        ' is rebuilt.
        Clear()
        computerLoad()

        '마이컴퓨터 번호 찾기
        ComNameSeek()
        ' Focus returns to txtName for the next entry.
        txtName.Focus()
    End Sub

    ''' <summary>
    ''' Clear resets only text, labels and the check box. The combo item lists, the visibility of
    ''' cmbSub2 and cmbSub3, and whether cmbSub1 is enabled stay as they were.
    ''' </summary>
    Private Sub Clear()
        txtName.Text = ""
        TxtUName.Text = ""
        CmbBu.Text = ""
        cmbSub1.Text = ""
        cmbSub2.Text = ""
        cmbSub3.Text = ""
        txtIP.Text = ""
        txtMacAddress.Text = ""
        lblLastTime.Text = ""
        lblWindowsVersion.Text = ""
        lblFrameWork.Text = ""
        chkIsMessages.Checked = False
    End Sub

    Private Sub frmComputer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The normal-cell cursor is an arrow, so grid rows read as click targets instead of text
        ' fields.
        Spr.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)

        '컴퓨터 리스트
        computerLoad()

        '부서출력
        BuseoLoad()
    End Sub

    ''' <summary>
    ''' Returns the kt_myung of the first row whose kt_code begins with "18" and whose third and
    ''' fourth characters equal Code, or "" when none matches. For example, Code "11" matches a
    ''' kt_code that begins "1811".
    ''' </summary>
    Private Function BuseoSeek(Code As String) As String
        Dim rtnVal As String
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow

        Strsql = " SELECT kt_myung FROM kt "
        Strsql &= " WHERE Left(kt_code, 2) = '18' "
        ' Code is compared with exactly two characters, so a three-character code never matches.
        Strsql &= " AND MID(kt_code, 3, 2) = '" & SqlText(Code) & "' "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            rtnVal = ""
        Else
            myRow = dt.Rows(0)
            rtnVal = Trim(myRow.Item("kt_myung") & "")
        End If
        dt = Nothing
        Return rtnVal
    End Function

    Private Sub BuseoLoad()
        Dim Strsql As String
        Dim buCode As String
        Dim buName As String
        Dim dt As DataTable
        Dim myRow As DataRow

        '콤보박스 클리어
        CmbBu.Items.Clear()

        ' MID(kt_code, 3, 3) takes three characters, so a kt_code of "18110" lists as "110 name";
        ' readers of CmbBu keep only the first two.
        Strsql = " SELECT MID(kt_code, 3, 3) AS bu, kt_myung FROM kt "
        Strsql &= " WHERE Left(kt_code, 2) = '18' "
        ' Rows whose third and fourth characters are "00" are left out of the list.
        Strsql &= " AND MID(kt_code, 3, 2) <> '00' "
        Strsql &= " ORDER BY kt_code ASC "

        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            dt = Nothing
            Exit Sub
        End If

        For Each myRow In dt.Rows
            ' The column is read as "Bu", which matches the "bu" alias because DataRow column
            ' lookup ignores case.
            buCode = Trim(myRow.Item("Bu") & "")
            buName = Trim(myRow.Item("kt_myung") & "")
            CmbBu.Items.Add(buCode & " " & buName)
        Next

        dt = Nothing
    End Sub

    Private Sub Spr_CellDoubleClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles Spr.CellDoubleClick
        Dim CName As String

        ' Header double-clicks carry no data row and are ignored.
        If e.ColumnHeader = True Then Exit Sub

        ' Column 0 holds computer_name, as written by computerLoad.
        CName = Trim(Spr.Sheets(0).Cells(e.Row, 0).Text)
        If Trim(CName) <> "" Then
            computerSeek(CName)
        End If
    End Sub


    Private Sub computerSeek(CName As String)
        Dim dt As DataTable
        Dim myRow As DataRow
        Dim Strsql As String
        Dim cUName As String
        Dim cBu As String
        Dim cSub() As String
        Dim cIP As String
        Dim cLastTime As String
        Dim cMacAddress As String
        Dim WinVersion As String
        Dim FrameWork As String
        Dim CheckingIsMessages As Boolean = False

        ' The inputs are cleared first, so an unknown name leaves an empty form with only the name
        ' filled in, ready for a new row.
        Clear()
        txtName.Text = Trim(CName)

        Strsql = "  SELECT * FROM computer "
        Strsql &= " WHERE computer_name = '" & SqlText(CName) & "'  "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            dt = Nothing
            Exit Sub
        End If

        myRow = dt.Rows(0)
        cUName = Trim(myRow.Item("computer_uname") & "")
        ' computer_bigo is split by position. "110305" gives "11", "03", "05" and "". A padded "11
        ' 05" gives a sub1 of two spaces, which Trim turns into "", and a sub2 of "05".
        cBu = Strings.Left(Trim(myRow.Item("computer_bigo") & ""), 2)
        ReDim Preserve cSub(2)
        cSub(0) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 3, 2))
        cSub(1) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 5, 2))
        cSub(2) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 7, 2))
        cIP = Trim(myRow.Item("computer_ip") & "")
        cLastTime = Trim(myRow.Item("computer_etc1") & "")
        cMacAddress = Trim(myRow.Item("computer_etc2") & "")
        WinVersion = Trim(myRow.Item("computer_winversion") & "")
        FrameWork = Trim(myRow.Item("computer_framework") & "")
        ' Only the exact text "1" checks the box, so NULL, "" and "0" all leave it unchecked.
        CheckingIsMessages = IIf(Trim(myRow.Item("computer_excludingmessages") & "") = "1", True, False)
        dt = Nothing

        '필드 출력
        TxtUName.Text = Trim(cUName)

        ' The code is shown with its kt name and no list lookup, so a code with no kt row shows as
        ' the code alone.
        CmbBu.Text = Trim(cBu) & " " & BuseoSeek(cBu)

        ' This repeats the setup done by CmbBu_SelectedIndexChanged, so the combos match the
        ' loaded code whichever item is selected.
        cmbSub2.Visible = False
        cmbSub3.Visible = False
        If Trim(cBu) = "06" Then
            JinchalLoad()

            cmbSub1.Text = cSub(0) & " " & JinchalMyungSeek(cSub(0))
            cmbSub1.Enabled = True

        ElseIf Trim(cBu) = "11" Then
            cmbSub2.Visible = True
            cmbSub3.Visible = True
            ByungDongLoad()

            ' "00" is the extra first entry that ByungDongLoad adds, so its label is written here
            ' instead of looked up in bsbase.
            If cSub(0) = "00" Then
                cmbSub1.Text = "00 전병동"
            Else
                cmbSub1.Text = Trim(cSub(0)) & " " & bsBaseNameSeek("1", Trim(cSub(0)))
            End If
            cmbSub2.Text = Trim(cSub(1)) & " " & bsBaseNameSeek("1", Trim(cSub(1)))
            cmbSub3.Text = Trim(cSub(2)) & " " & bsBaseNameSeek("1", Trim(cSub(2)))

            cmbSub1.Enabled = True

        Else
            cmbSub1.Enabled = False
        End If

        'HTS 에서 아이피 가져오도록 수정
        cIP = ComputerIPSeek(CName)

        ' An IP that is not digits and dots becomes "". IsNumeric("") is False, so an empty result
        ' stays empty, and CR/LF are stripped before display.
        If IsNumeric(Replace(cIP, ".", "")) = False Then
            cIP = ""
        End If
        txtIP.Text = Replace(cIP, vbCrLf, "")

        'DB에서 가져오도록 변경
        lblLastTime.Text = cLastTime

        'DB에서 가져오도록 변경
        txtMacAddress.Text = cMacAddress

        ' The label shows the stored code followed by its name, for example "7
        ' Windows7(Windows2008 R2)".
        lblWindowsVersion.Text = WinVersion & " " & winVersionNameSeek(WinVersion)

        lblFrameWork.Text = FrameWork

        chkIsMessages.Checked = CheckingIsMessages

    End Sub

    Private Sub computerLoad()
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow
        Dim cName As String
        Dim cUname As String
        Dim cBu As String
        Dim cSub() As String
        Dim cIP As String
        Dim cLastTime As String
        Dim cMacAddress As String
        Dim WinVersion As String
        Dim FrameWork As String
        Dim No As Long

        '스프레드 클리어
        With Spr.Sheets(0)
            ' The sheet is emptied and set to zero rows, so an empty table leaves a blank grid.
            .ClearRange(0, 0, .RowCount - 1, .ColumnCount - 1, True)
            .RowCount = 0
        End With

        Strsql = " SELECT * FROM computer "
        Strsql &= " ORDER BY computer_name ASC "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            dt = Nothing
            Exit Sub
        End If
        No = 0

        With Spr.Sheets(0)
            ' One grid row per computer, in computer_name order. No is the row index and advances
            ' once per record.
            .RowCount = dt.Rows.Count
            '출력
            For Each myRow In dt.Rows
                cName = Trim(myRow.Item("computer_name") & "")
                cUname = Trim(myRow.Item("computer_uname") & "")
                ' The same positional split of computer_bigo as in computerSeek: two characters
                ' for the CmbBu code, then two for each sub code.
                cBu = Strings.Left(Trim(myRow.Item("computer_bigo") & ""), 2)

                ReDim Preserve cSub(2)
                cSub(0) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 3, 2))
                cSub(1) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 5, 2))
                cSub(2) = Trim(Mid(Trim(myRow.Item("computer_bigo") & ""), 7, 2))

                cIP = Trim(myRow.Item("computer_ip") & "")
                cLastTime = Trim(myRow.Item("computer_etc1") & "")
                cMacAddress = Trim(myRow.Item("computer_etc2") & "")
                WinVersion = Trim(myRow.Item("computer_winversion") & "")
                FrameWork = Trim(myRow.Item("computer_framework") & "")


                .Cells(No, 0).Text = Trim(cName)
                .Cells(No, 1).Text = Trim(cUname)

                ' Columns are 0 name, 1 uname, 2 CmbBu code and name, 3 to 5 sub codes, 6 IP, 7
                ' last time, 8 MAC, 9 Windows version and 10 framework.
                If Trim(cBu) <> "" Then .Cells(No, 2).Text = cBu & " " & BuseoSeek(cBu)

                ' Only "06" and "11" fill column 3. For any other code, columns 3 to 5 stay empty.
                Select Case Trim(cBu)
                    Case "06"
                        .Cells(No, 3).Text = cSub(0) & " " & JinchalMyungSeek(cSub(0))
                    Case "11"
                        If Trim(cSub(0)) <> "" Then
                            If Trim(cSub(0)) = "00" Then
                                .Cells(No, 3).Text = "00 전병동"
                            Else
                                .Cells(No, 3).Text = cSub(0) & " " & bsBaseNameSeek("1", Trim(cSub(0)))
                            End If
                        Else
                            ' A blank first sub code under "11" is still written, as a space
                            ' followed by whatever bsBaseNameSeek returns for "".
                            .Cells(No, 3).Text = cSub(0) & " " & bsBaseNameSeek("1", Trim(cSub(0)))
                        End If
                        ' Columns 4 and 5 are written only when their sub code is not blank.
                        If Trim(cSub(1)) <> "" Then .Cells(No, 4).Text = cSub(1) & " " & bsBaseNameSeek("1", Trim(cSub(1)))
                        If Trim(cSub(2)) <> "" Then .Cells(No, 5).Text = cSub(2) & " " & bsBaseNameSeek("1", Trim(cSub(2)))

                End Select

                .Cells(No, 6).Text = cIP
                .Cells(No, 7).Text = cLastTime
                .Cells(No, 8).Text = cMacAddress
                .Cells(No, 9).Text = WinVersion & " " & winVersionNameSeek(WinVersion)
                .Cells(No, 10).Text = FrameWork

                No += 1
            Next
        End With
        dt = Nothing
    End Sub

    ''' <summary>
    ''' Turns a stored Windows code into a display name. There is no case for "6", and any code not
    ''' listed, including "", gives "".
    ''' </summary>
    Private Function winVersionNameSeek(winVersion As String) As String
        Dim rtnVal As String

        Select Case Trim(winVersion)
            Case "0"
                rtnVal = "Unkown"

            Case "1"
                rtnVal = "WindowsXp 이전"

            Case "2"
                rtnVal = "Windows2000"

            Case "3"
                rtnVal = "WindowsXp"

            Case "4"
                rtnVal = "Windows2003(R2)"

            Case "5"
                rtnVal = "Vista(Windows2008)"

            Case "7"
                rtnVal = "Windows7(Windows2008 R2)"

            Case "8"
                rtnVal = "Windows8(Windows2012)"

            Case "9"
                rtnVal = "Windows8.1(Windows2012 R2)"
            Case "10"
                rtnVal = "Windows10(Windows2016)"
            Case Else
                rtnVal = ""
        End Select

        Return rtnVal
    End Function


    ''' <summary>
    ''' Selecting the whole name on entry lets a new name overwrite the old one.
    ''' </summary>
    Private Sub Txtname_Enter(sender As Object, e As EventArgs) Handles txtName.Enter
        txtName.SelectionStart = 0
        txtName.SelectionLength = txtName.Text.Length
    End Sub

    Private Sub TxtName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtName.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter loads the typed computer into the form before focus moves on.
                Dim CName As String = Trim(txtName.Text)
                If Trim(CName) <> "" Then
                    computerSeek(CName)
                End If
                SendKeys.Send("{TAB}")
            Case Keys.Up
                SendKeys.Send("+{TAB}")
            Case Keys.Down
                SendKeys.Send("{TAB}")
        End Select
    End Sub

    ''' <summary>
    ''' Upper-casing on leave keeps the displayed name in the same form btnSave stores.
    ''' </summary>
    Private Sub txtName_Leave(sender As Object, e As EventArgs) Handles txtName.Leave
        txtName.Text = UCase(txtName.Text)
    End Sub

    Private Sub Txtuname_Enter(sender As Object, e As EventArgs) Handles TxtUName.Enter
        TxtUName.SelectionStart = 0
        TxtUName.SelectionLength = TxtUName.Text.Length
    End Sub

    Private Sub TxtUName_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtUName.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                SendKeys.Send("{TAB}")
            Case Keys.Up
                SendKeys.Send("+{TAB}")
            Case Keys.Down
                SendKeys.Send("{TAB}")
        End Select
    End Sub


    ''' <summary>
    ''' Fills cmbSub1 with one entry per doctor_code, using the newest doctor_ymd row among those in
    ''' force today.
    ''' </summary>
    Private Sub JinchalLoad()
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow
        Dim doctorCode As String
        Dim doctorName As String
        Dim ymd As String
        Dim lastCode As String

        lastCode = ""

        cmbSub1.Items.Clear()

        ' The yyyyMMdd text compares in date order as a string, which both conditions below depend
        ' on.
        ymd = Format(Today, "yyyyMMdd")
        Strsql = " SELECT doctor_code, doctor_myung FROM doctor "
        Strsql &= " WHERE doctor_ymd <= '" & ymd & "' "
        Strsql &= " AND ( doctor_jungji = '' "
        Strsql &= " OR doctor_jungji >= '" & ymd & "' ) "
        ' Sorting by code, then by doctor_ymd descending, puts all rows for one code next to each
        ' other with the newest first.
        Strsql &= " ORDER BY doctor_code ASC, doctor_ymd DESC "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            dt = Nothing
            Exit Sub
        End If

        For Each myRow In dt.Rows
            doctorCode = Trim(myRow.Item("doctor_code") & "")
            doctorName = Trim(myRow.Item("doctor_myung") & "")

            ' Only the first row of each code group is added. For example, two rows for one code
            ' appear together, newest first, and only the newest becomes an item.
            If Trim(lastCode) <> Trim(doctorCode) Then
                cmbSub1.Items.Add(doctorCode & " " & doctorName)
                lastCode = Trim(doctorCode)
            End If
        Next
        dt = Nothing
    End Sub

    ''' <summary>
    ''' Returns the doctor_myung of the newest doctor_ymd row for the code, without the date filter
    ''' that JinchalLoad uses, so a doctor who is no longer listed still gets a name.
    ''' </summary>
    Private Function JinchalMyungSeek(Jinchal As String) As String
        Dim rtnVal As String
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow
        Dim ymd As String

        ymd = Format(Today, "yyyyMMdd")
        Strsql = " SELECT doctor_myung FROM doctor "
        Strsql &= " WHERE doctor_code = '" & SqlText(Jinchal) & "' "
        Strsql &= " ORDER BY doctor_ymd DESC "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            rtnVal = ""
        Else
            myRow = dt.Rows(0)
            rtnVal = Trim(myRow.Item("doctor_myung") & "")
        End If
        dt = Nothing
        Return rtnVal
    End Function

    ''' <summary>
    ''' Fills all three sub combos with the same bsbase stations where bsb_index is "1", in station
    ''' order.
    ''' </summary>
    Private Sub ByungDongLoad()
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow
        Dim stationCode As String
        Dim stationName As String

        cmbSub1.Items.Clear()
        cmbSub2.Items.Clear()
        cmbSub3.Items.Clear()
        Strsql = " SELECT bsb_station, bsb_stationname FROM bsbase "
        Strsql &= " WHERE bsb_index = '1' "
        Strsql &= " ORDER BY bsb_station ASC "
        dt = My_SELECT(myCon, Strsql, "")
        ' With no stations, all three lists stay empty and the "00" entry is not added either.
        If dt.Rows.Count = 0 Then
            dt = Nothing
            Exit Sub
        End If

        ' "00 전병동" is offered only in cmbSub1, as its first item.
        cmbSub1.Items.Add("00 전병동")

        For Each myRow In dt.Rows
            stationCode = Trim(myRow.Item("bsb_station") & "")
            stationName = Trim(myRow.Item("bsb_stationname") & "")
            cmbSub1.Items.Add(stationCode & " " & stationName)
            cmbSub2.Items.Add(stationCode & " " & stationName)
            cmbSub3.Items.Add(stationCode & " " & stationName)
        Next

        dt = Nothing
    End Sub

    ''' <summary>
    ''' Returns the kt_myung of the first row, by kt_code, whose kt_code begins with "19", whose
    ''' fourth character equals Code and whose kt_kita begins with "11", or "" when none matches.
    ''' </summary>
    Private Function ByongDongSeek(Code As String) As String
        Dim rtnVal As String
        Dim Strsql As String
        Dim dt As DataTable
        Dim myRow As DataRow

        Strsql = " SELECT kt_myung FROM kt "
        Strsql &= " WHERE Left(kt_code, 2) = '19' "
        Strsql &= " AND MID(kt_code, 4, 1) = '" & SqlText(Code) & "' "
        Strsql &= " AND Left(kt_kita, 2) = '11' "
        Strsql &= " ORDER BY kt_code ASC "
        dt = My_SELECT(myCon, Strsql, "")
        If dt.Rows.Count = 0 Then
            rtnVal = ""
        Else
            myRow = dt.Rows(0)
            rtnVal = Trim(myRow.Item("kt_myung") & "")
        End If
        dt = Nothing
        Return rtnVal
    End Function

    Private Sub Spr_CellClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles Spr.CellClick

    End Sub

    ''' <summary>
    ''' Prepares a value for a single-quoted MySQL literal, and returns "" for Nothing.
    ''' </summary>
    Private Function SqlText(value As String) As String
        If value Is Nothing Then Return ""
        ' Backslashes are doubled first, so the quotes added after are not doubled again. For
        ' example, O'N\x becomes O''N\\x.
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

End Class
