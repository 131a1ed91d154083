' Stands in for the optometry-room devices input of the maker's controls (검안실 OpticInputService): logs the call.
Namespace pelnodexControls.검안실.Controller
    Public Enum InputGubun
        일위대
    End Enum

    Public Class OpticInputService
        Private ReadOnly _gubun As InputGubun

        Public Sub New(gubun As InputGubun)
            _gubun = gubun
        End Sub

        Public Sub OpticDataToInput()
            LogCall("OpticInputService.OpticDataToInput", _gubun)
        End Sub
    End Class
End Namespace
