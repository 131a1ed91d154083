''' <summary>
''' Three options; Default comes first, so it has the value 0.
''' </summary>
Public Enum eSuClientDownLoad
    [Default]
    All
    Computer
End Enum
