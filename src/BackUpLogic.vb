' Starts the external cspBackup.exe for backups scheduled in suclient.ini, opens its settings and
' sends computer logs from one designated machine. Backup is the scheduled entry point; once the
' newer backup setting is detected, backupSettingCheck latches and the ini-based schedule is
' skipped for the life of the instance.
Imports pelnodexDemonCom
Imports pelnodexModCommon
Imports pelnodexModCommon.Data
Imports pelnodexModCommon.Logics
Imports System.Windows.Forms

Public Class BackUpLogic

#Region " 백업 "
    Private backupSettingCheck As Boolean

    Private Function NewBackupSettingExists() As Boolean
        Return clsBaseList.Exists("16", "1")
    End Function

    Private Sub BackupCheck()
        Dim suclientBU = Trim(IniFile_Read(Application.StartupPath & "\suclient.ini", "백업설정", "02"))
        Dim backupTime1 = Trim(IniFile_Read(Application.StartupPath & "\suclient.ini", "백업설정", "04"))
        Dim backupTime2 = Trim(IniFile_Read(Application.StartupPath & "\suclient.ini", "백업설정", "06"))
        Dim backupTime1Done = Trim(IniFile_Read(Application.StartupPath & "\suclient.ini", "백업설정", "backup1"))
        Dim backupTime2Done = Trim(IniFile_Read(Application.StartupPath & "\suclient.ini", "백업설정", "backup2"))

        If Val(suclientBU) > 0 Then

            ' Each slot fires in the hour named by the first two characters of its time, and the
            ' done stamp's first ten characters (yyyyMMddHH) stop a rerun within that hour, so
            ' slot 0230 runs once during 02:00 to 02:59. If both slots share an hour, slot 1 wins
            ' and slot 2 runs on a later call.
            If Format(Now, "HH") = Left(backupTime1, 2) AndAlso Format(Now, "yyyyMMddHH") <> Left(backupTime1Done, 10) Then

                modCommon.ErrLog2("백업1 start", False)
                Dim backupProcess As New Process
                backupProcess.StartInfo.FileName = Application.StartupPath & "\cspBackup.exe"
                backupProcess.StartInfo.Arguments = "1 1"
                ' The stamp is written before Start, so a launch that fails still counts for that
                ' hour.
                IniFile_Write(Application.StartupPath & "\suclient.ini", "백업설정", "backup1", Format(Now, "yyyyMMddHHmmss"))
                backupProcess.Start()
                modCommon.ErrLog2("백업1 end", False)

            ElseIf Format(Now, "HH") = Left(backupTime2, 2) AndAlso Format(Now, "yyyyMMddHH") <> Left(backupTime2Done, 10) Then

                modCommon.ErrLog2("백업2 start", False)
                Dim backupProcess As New Process
                backupProcess.StartInfo.FileName = Application.StartupPath & "\cspBackup.exe"
                backupProcess.StartInfo.Arguments = "1 2"
                IniFile_Write(Application.StartupPath & "\suclient.ini", "백업설정", "backup2", Format(Now, "yyyyMMddHHmmss"))
                backupProcess.Start()
                modCommon.ErrLog2("백업2 end", False)

            End If
        End If

    End Sub

    Friend Sub Backup()
        ' 백업
        If 0 > Process.GetProcessesByName("cspbackup").GetUpperBound(0) And backupSettingCheck = False Then

            If NewBackupSettingExists() Then
                backupSettingCheck = True
                Return
            End If

            BackupCheck()
        End If

    End Sub

    Friend Sub SendLog()
        ' 컴퓨터로그 이메일 발송
        If modCommon.ServerSetupRead("00", "125").ToUpper = COMNAME.ToUpper Then
            DllReflection("cspBackup.exe", "clsBackup").BackupLogCpmSendCheck()
        End If
    End Sub

    Public Sub LoadSetting()
        Dim isNewBackupSetting = NewBackupSettingExists(), type = If(isNewBackupSetting, "B", "")
        ' Without the new setting the user is asked; Yes passes B to cspBackup.exe, and No passes
        ' an empty argument.
        If Not isNewBackupSetting AndAlso Msg("신규백업설정으로 진행하시겠습니까?", MessageBoxButtons.YesNo, 1, "") = DialogResult.Yes Then type = "B"
        Dim setting As New ProcessStartInfo With {.FileName = String.Format("{0}\cspBackup.exe", Application.StartupPath), .Arguments = type}
        Dim setupProcess As New Process With {.StartInfo = setting}
        setupProcess.Start()
    End Sub

#End Region

End Class
