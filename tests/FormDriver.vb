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
''' Answers the message boxes that the code under test shows (Msg / MessageBox.Show / MsgBox, modal): while it lives, a
''' WinForms timer, which ticks inside the message box's modal loop, notes each box's text and closes it with Answer.
''' </summary>
Friend Class MessageBoxAnswer
    Implements IDisposable

    Private WithEvents timer As New Timer With {.Interval = 100}
    Friend ReadOnly Texts As New List(Of String)
    Friend Property Answer As DialogResult

    Friend Sub New(Optional answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        timer.Start()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible OrElse f.DialogResult <> DialogResult.None Then Continue For
            Texts.Add(CStr(Field(f, "msgbox_text")))
            f.DialogResult = Answer
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
