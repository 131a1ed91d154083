''' <summary>
''' Helpers of the message and update tests (private members and message boxes: FormDriver): the open windows and the stand-ins' log (stubs.log beside the program).
''' </summary>
Friend Module UiTestHelp

    Friend Function OpenForms(name As String) As List(Of Form)
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.Name = name).ToList()
    End Function

    Friend Sub CloseForms(ParamArray names() As String)
        For Each name In names
            For Each f In OpenForms(name)
                f.Close()
                f.Dispose()
            Next
        Next
    End Sub

    Private ReadOnly StubLogPath As String = Path.Combine(Application.StartupPath, "stubs.log")

    ''' <summary>The length of stubs.log now, to read what the stand-ins log after it.</summary>
    Friend Function StubLogMark() As Long
        Return If(File.Exists(StubLogPath), New FileInfo(StubLogPath).Length, 0)
    End Function

    ''' <summary>What the stand-ins logged since mark, waiting up to waitSeconds for expect to appear (programs log later).</summary>
    Friend Function StubLogSince(mark As Long, Optional expect As String = Nothing, Optional waitSeconds As Integer = 0) As String
        Dim until = Now.AddSeconds(waitSeconds)
        Do
            Dim s = ""
            If File.Exists(StubLogPath) Then
                Dim all = File.ReadAllBytes(StubLogPath)
                s = System.Text.Encoding.UTF8.GetString(all, CInt(mark), all.Length - CInt(mark))
            End If
            If expect Is Nothing OrElse s.Contains(expect) OrElse Now > until Then Return s
            Threading.Thread.Sleep(200)
        Loop
    End Function
End Module
