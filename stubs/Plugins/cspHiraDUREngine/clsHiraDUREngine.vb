' Stands in for the maker's cspHiraDUREngine.dll (background send to the HIRA DUR service): logs the call.
Public Class clsHiraDUREngine
    Public Sub HIRADURBackGroundSend(client As Object, pres As Object, result As Object, computer As String)
        LogCall("clsHiraDUREngine.HIRADURBackGroundSend", client, pres, result, computer)
    End Sub
End Class
