''' <summary>
''' Contract exposing Sec, two Boolean flags and SetController for an AutoUpdateController.
''' </summary>
Public Interface IAutoUpdate
    Property Sec As Integer
    Sub SetController(controller As AutoUpdateController)
    Property TenMinuteButtonEnabled As Boolean
    Property notUpdate As Boolean
End Interface
