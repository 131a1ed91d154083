' Finds add-order records that flag this computer and shows one alert dialog per record. Each
' record's auto number is kept in AlertAutos while its dialog is open, so a repeated call to
' ShowAlerts does not open the same record twice. Closing a dialog removes its number from the
' list. Clicking OK marks this computer's entry in the record's etc1 list as read, and sets the
' record's check flag to "N" once no entry is unread. Right-clicking OK offers to do this for
' every tracked record and then closes all alert dialogs.
Imports System.Windows.Forms
Imports galvaVo.Models
Imports pelnodexControls
Imports pelnodexModCommon
Imports pelnodexModCommon.modCommon

Public Class AddOrderLogic

    Private ReadOnly Property AlertAutos As New List(Of Integer)

    Public Sub ShowAlerts()
        ' Only users whose userBu passes AuthCheck get alerts; the rest return before the
        ' repository is queried.
        If AuthCheck() = False Then
            Return
        End If

        Dim addOrders = AddOrderRepository.GetAddOrderList()

        If addOrders.Count = 0 Then
            Return
        End If

        For Each ad In addOrders
            ' A record is shown only when its etc1 list holds a "Y" entry for this computer.
            If IsMessageExists(ad) Then

                Dim hrText = GetHeaderText(ad)
                ' GetHeaderText returns Nothing for an unknown index, and VB string comparison
                ' treats Nothing as equal to "", so the body is empty as well.
                Dim bdText = If(hrText <> "", hrText & vbNewLine & vbNewLine & ad.message, "")

                ' An auto number already in the list has an open dialog, so nothing new is shown
                ' for it.
                If AlertAutos.Contains(ad.auto) Then
                Else
                    AlertAutos.Add(ad.auto)
                    Dim alert As New AlertInstance(Me, ad.auto, hrText, bdText)
                    alert.Show()
                End If
            End If
        Next
    End Sub

    Private Function AuthCheck() As Boolean
        ' Only the codes 01, 03, 06 and 11 can pass. Code 06 also needs a non-blank userPart(0),
        ' and 11 needs a non-blank stationSql.
        Select Case userBu
            Case "01", "03"
                If Trim(userBu) = "" Then
                    Return False
                End If
            Case "06"
                If Trim(userPart(0)) = "" Then
                    Return False
                End If
            Case "11"
                If Trim(stationSql) = "" Then
                    Return False
                End If
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Function IsMessageExists(ad As AddOrderModel) As Boolean
        ' etc1 holds "|"-separated entries made of a one-character flag followed by a computer
        ' name. For example, "YPC1|NPC2" with COMNAME "pc1" returns True, because both flag and
        ' name are compared in upper case. An empty etc1 splits into one empty entry and returns
        ' False.
        Dim adComputers = Split(ad.etc1, "|")

        For i = 0 To UBound(adComputers)
            Dim sYn = Left(adComputers(i), 1)
            Dim adComName = Mid(adComputers(i), 2)

            If UCase(sYn) = "Y" AndAlso UCase(adComName) = UCase(COMNAME) Then
                Return True
            End If
        Next i

        Return False
    End Function

    Private Function GetHeaderText(ad As AddOrderModel) As String
        Dim hdrTxt As String

        ' Index codes map to fixed header texts; the returned header puts the record's suname in
        ' backticks before the text.
        Select Case ad.index
            Case "00", "01", "03"
                hdrTxt = "추가처방이 있습니다.!!"
            Case "10"
                hdrTxt = "PRN 추가처방이 있습니다.!!"
            Case "20"
                hdrTxt = "새로운 컨설트요청이 있습니다.!!"
            Case "21"
                hdrTxt = "컨설트요청이 취소되었습니다.!!"
            Case "30"
                hdrTxt = "새로운 전과(Transfer) 요청이 있습니다.!!"
            Case "31"
                hdrTxt = "전과(Transfer) 취소되었습니다.!!"
            Case Else
                Return Nothing
        End Select

        Return $"`{ad.suname}` 님의 {hdrTxt}"
    End Function

    Private Class AlertInstance

        ''' <summary>
        ''' Frm is a non-modal dialog whose OK button and close event are wired in the constructor.
        ''' </summary>
        Private WithEvents Frm As AlertDialog

        Private ReadOnly mySet As New My.MySettings

        Private ReadOnly parent As AddOrderLogic

        ''' <summary>
        ''' Left-click on OK checks only this record and closes the dialog. MouseUp with the right
        ''' button instead runs the check-all path. FormClosed always removes the record from the
        ''' parent's list, whichever way the dialog closes.
        ''' </summary>
        Sub New(parent As AddOrderLogic, adAuto As Integer, title As String, value As String)
            Me.parent = parent

            Frm = New AlertDialog(title, value) With {
                .TopMost = mySet.Alert_TopMost
            }
            AddHandler Frm.btnOK.Click, Sub(sender, e)
                                            AddOrderCheck(adAuto)
                                            Frm.Close()
                                        End Sub
            AddHandler Frm.btnOK.MouseUp, AddressOf AllMessageRead

            AddHandler Frm.FormClosed, Sub()
                                           parent.AlertAutos.Remove(adAuto)
                                       End Sub
        End Sub

        Private Sub AllMessageRead(sender As Object, e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                If Msg("메시지를 전체 확인 처리하시겠습니까?", MessageBoxButtons.YesNo) = DialogResult.No Then Return

                ' The dialogs are closed only after this loop, because closing them fires
                ' FormClosed, which removes items from the list being enumerated.
                For Each adAuto In parent.AlertAutos
                    AddOrderCheck(adAuto)
                Next

                AllAlertDialogClose()
            End If
        End Sub

        Private Sub AddOrderCheck(adAuto As Integer)
            ' A zero auto number is ignored.
            If adAuto = 0 Then Return

            Dim ComData = AddOrderRepository.GetAddOrderComputerInfo(adAuto)

            ' Comparing a String with Nothing in VB is also true for "", so an empty computer list
            ' is neither rewritten nor flagged.
            If ComData <> Nothing Then
                Dim adAllChecked = TryGetComData(ComData)

                ' The rewritten list is saved first; the check flag is set to "N" only when no "Y"
                ' entries remain.
                AddOrderRepository.UpdateComData(ComData, adAuto)

                If adAllChecked Then
                    AddOrderRepository.UpdateAdChk("N", adAuto)
                End If
            End If
        End Sub

        Private Sub AllAlertDialogClose()
            Dim lstFrm = New List(Of Form)

            ' Matching forms are gathered into a separate list first, because closing a form while
            ' iterating Application.OpenForms would change the collection.
            For Each openFrm As Form In Application.OpenForms
                If openFrm.Name = "AlertDialog" AndAlso openFrm.ProductName = "pelnodexControls" Then
                    lstFrm.Add(openFrm)
                End If
            Next

            For i = 0 To lstFrm.Count - 1
                lstFrm(i).Close()
                lstFrm(i).Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Sets this computer's entry to "N", matching the name in any case as IsMessageExists does,
        ''' rewrites comData in place and returns True if no "Y" entry remains. Example: "YPC1|YPC2"
        ''' with COMNAME "PC1" becomes "NPC1|YPC2" and returns False.
        ''' </summary>
        Private Function TryGetComData(ByRef comData As String) As Boolean
            Dim adAllChecked = True
            Dim atoms = Split(comData, "|")
            Dim sAtoms As New List(Of String)

            For i = 0 To UBound(atoms)
                sAtoms.Add(atoms(i))

                ' Only the flag character is replaced; entries for other computers are kept as
                ' they are.
                If UCase(Mid(sAtoms(i), 2)) = UCase(COMNAME) Then
                    sAtoms(i) = "N" & Mid(sAtoms(i), 2)
                End If
                If Left(sAtoms(i), 1) = "Y" Then
                    adAllChecked = False
                End If
            Next

            comData = Join(sAtoms.ToArray, "|")

            Return adAllChecked
        End Function

        Public Sub Show()
            Frm.Show()

            ' Alert_Sound and Alert_TopMost come from the application's user settings.
            If mySet.Alert_Sound Then
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
            End If
        End Sub
    End Class


End Class
