Imports System.Reflection

''' <summary>
''' Helpers of the message and update tests (private members: FormDriver): the open windows, answers to modal message
''' boxes, and the stand-ins' log (stubs.log beside the program).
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

    ''' <summary>
    ''' Answers the next modal dialog (a Msg call blocks in its own message loop) with result, from a WinForms timer that
    ''' ticks inside that loop. The returned list receives the dialog's text; dispose the timer when done.
    ''' </summary>
    Friend Function AnswerDialog(result As DialogResult, ByRef seen As List(Of String)) As Timer
        Dim texts As New List(Of String)
        seen = texts
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               texts.Add(String.Join(" ", dlg.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
                                   Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(dlg))))
                               dlg.DialogResult = result
                           End Sub
        t.Start()
        Return t
    End Function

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
