' Lets an implementer be handed its ClickDemonController through SetController.
Namespace Controllers
Public Interface IClickDemon
    Sub SetController(clickDemonController As ClickDemonController)
End Interface
End Namespace
