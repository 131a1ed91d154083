' Stands in for the TTS speaker (waiting-room voice calls) that galvaVo's TtsLogic drives: logs the call.
Namespace galvaVo
    Public Class TtsLogic
        Public Shared Sub TtsBroadCast(arg As String)
            LogCall("TtsLogic.TtsBroadCast", arg)
        End Sub

        Public Shared Sub TtsBaselistSearch(computerName As String)
            LogCall("TtsLogic.TtsBaselistSearch", computerName)
        End Sub
    End Class
End Namespace
