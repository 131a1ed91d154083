' The stand-ins' log, linked into every stand-in project under stubs/: each call appends the line
' "yyyy-MM-dd HH:mm:ss <file> <member>(<arguments>)" to stubs.log in the folder of the stand-in's own file (out/).
Friend Module StubLog
    Friend Sub LogCall(member As String, ParamArray args() As Object)
        Dim file = GetType(StubLog).Assembly.Location
        Dim text = String.Join(", ", args.Select(Function(a) If(a Is Nothing, "Nothing", If(TypeOf a Is String, """" & a & """", a.ToString()))))
        Try
            IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(file), "stubs.log"),
                                  Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & IO.Path.GetFileName(file) & " " & member & "(" & text & ")" & Environment.NewLine)
        Catch
        End Try
    End Sub
End Module
