Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports DevComponents.DotNetBar
Imports pelnodexModels
Public Class EmergencyTimer
  Private WithEvents Timer As Timer
  Private Const dbName = "cpm"
  Private svCon As MySqlConnection = Nothing

  ''' <summary>
  ''' The check runs once right away at construction, and then again on every timer tick: 1000 × 60
  ''' × 10 = 600,000 ms.
  ''' </summary>
  Public Sub New()
    EmergencyStart()
    Timer = New Timer
    Timer.Interval = 1000 * 60 * 10 '10분
    Timer.Start()
  End Sub

  ''' <summary>
  ''' Stops the timer first, so no further tick can call EmergencyStart while the connection is
  ''' being closed.
  ''' </summary>
  Public Sub Dispose()
    Timer.Stop()
    Timer.Dispose()
    If svCon IsNot Nothing Then
      svCon.Close()
      svCon.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Compares the stored timestamp of cspEmergency.exe with the copy in the startup folder, then
  ''' downloads and launches it when that copy is missing or strictly older; a failed connection
  ''' returns before anything else runs.
  ''' </summary>
  Private Sub EmergencyStart()
    If ServerConnectMariaDB(svCon) <> "Y" Then
      Return
    End If

    Try
      Dim lastWriteTime As Date
      Dim downLoadPath = $"{Application.StartupPath}\cspEmergency.exe"
      Dim sql As String
      Dim dt As DataTable

      ' 버전 체크
      sql = $"
SELECT ef_lastwritetime FROM eclickfiles
WHERE ef_filename = 'cspEmergency.exe'
AND ef_path = '' "

      dt = My_SELECT(svCon, sql, dbName)
      ' With no matching row, lastWriteTime stays Nothing (Date.MinValue), so the comparison below
      ' is skipped.
      lastWriteTime = If(dt.Rows.Count > 0, dt.Rows(0)("ef_lastwritetime"), Nothing)
      dt.Dispose()
      If lastWriteTime <> Nothing Then

        ' 비교 및 다운로드
        Dim fi As New IO.FileInfo(downLoadPath)
        If fi.Exists Then
          ' An equal or newer local timestamp means no download and no launch.
          If fi.LastWriteTime < lastWriteTime Then
            Dim cspFile As New pelnodexModCommon.CsFile(fi.FullName)
            cspFile.Delete()
            If EmergencyExeDownLoad(svCon, lastWriteTime, fi.FullName) Then
              Process.Start(fi.FullName)
            End If
          End If
        Else
          If EmergencyExeDownLoad(svCon, lastWriteTime, fi.FullName) Then
            Process.Start(fi.FullName)
          End If
        End If
      End If

    Catch
    End Try

    ' This runs after the Try, so the connection is closed on each check that got past the connect
    ' test, even when a step failed.
    svCon.Close()
    svCon.Dispose()
  End Sub

  Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
    EmergencyStart()
  End Sub

  Private Function EmergencyExeDownLoad(svCon As MySqlConnection, lastWriteTime As Date, downLoadPath As String) As Boolean
    Dim sql As String = $"
SELECT ef_file FROM eclickfiles
WHERE ef_filename = 'cspEmergency.exe'
AND ef_path = '' "

    Dim dt As DataTable = My_SELECT(svCon, sql, dbName)
    ' False when no row exists, which makes the caller skip Process.Start.
    Dim result As Boolean = dt.Rows.Count > 0

    If result Then
      DecompressFile_FromByte(dt.Rows(0)("ef_file"), downLoadPath)
      ' Stamping the file with the database time makes the next tick's comparison find equal
      ' times, so the file is not downloaded again.
      IO.File.SetLastWriteTime(downLoadPath, lastWriteTime)
    End If

    dt.Dispose()

    Return result
  End Function

End Class
