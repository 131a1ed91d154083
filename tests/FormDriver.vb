Imports System.Reflection

''' <summary>Drives the program's forms from the tests: private members through reflection, message boxes answered.</summary>
Friend Module FormDriver
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>Calls a private method (e.g. an event handler) of the object.</summary>
    Friend Function Invoke(obj As Object, name As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, Any).Invoke(obj, args)
    End Function

    ''' <summary>A private field of the object (a WithEvents field is stored as _name).</summary>
    Friend Function Field(obj As Object, name As String) As Object
        Return If(obj.GetType().GetField(name, Any), obj.GetType().GetField("_" & name, Any)).GetValue(obj)
    End Function
End Module

''' <summary>
''' Answers the message boxes that the code under test shows (MessageBox.Show / MsgBox, modal): while it lives, a
''' WinForms timer, which ticks inside the message box's modal loop, notes each box's text and clicks its button
''' named Answer ("OK", "Cancel", …).
''' </summary>
Friend Class MessageBoxAnswer
    Implements IDisposable

    Private WithEvents timer As New Timer With {.Interval = 100}
    Friend ReadOnly Texts As New List(Of String)
    Friend Property Answer As String

    Friend Sub New(Optional answer As String = "OK")
        Me.Answer = answer
        timer.Start()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            Texts.Add(CStr(Field(f, "msgbox_text")))
            f.Controls.OfType(Of Button)().First(Function(b) b.Text = Answer).PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
