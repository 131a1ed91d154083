' Keeps one shared tick counter: callers advance it with AddTick and ask Term whether the current
' count is a multiple of a period.
Namespace Libs 
Friend Class TickRoutine
    Friend Shared _instance As TickRoutine
    Private Property Ticks As Long = 0
    Private Property IsFirst As Boolean = True

    Friend Shared ReadOnly Property Instance() As TickRoutine
        Get
            If _instance Is Nothing Then _instance = New TickRoutine()
            Return _instance
        End Get
    End Property

    Public Function Term(ByVal sec As Integer, Optional ByVal isFirstLoad As Boolean = True) As Boolean

        ' Passing isFirstLoad as False suppresses matches until OnlyFirstLoading has been called
        ' once.
        If Not isFirstLoad AndAlso IsFirst Then
            Return False
        End If

        ' Tick 0 matches every period, so Term(5) is true at 0, 5 and 10; a period of 0 throws
        ' DivideByZeroException.
        Return Ticks Mod sec = 0

    End Function
    Public Function OnlyFirstLoading() As Boolean
        If Not IsFirst Then Return False

        IsFirst = not IsFirst

        Return True
    End Function

    Public Sub AddTick()
        Ticks += 1
    End Sub
End Class
End Namespace
