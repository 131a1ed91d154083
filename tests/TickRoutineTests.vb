Imports galvaVo.Libs

Public Class TickRoutineTests

    <Fact>
    Public Sub TermFollowsTheTickCountAndTheFirstLoad()
        TickRoutine._instance = Nothing
        Dim t = TickRoutine.Instance

        ' Tick 0: every duty that may run at the start is due; one that waits for the first load is not.
        Assert.True(t.Term(600))
        Assert.False(t.Term(600, False))

        Assert.True(t.OnlyFirstLoading())
        Assert.False(t.OnlyFirstLoading())
        Assert.True(t.Term(600, False))

        For i = 1 To 20
            t.AddTick()
        Next
        Assert.True(t.Term(10))
        Assert.True(t.Term(20, False))
        Assert.False(t.Term(15))
        Assert.False(t.Term(600))
    End Sub
End Class
