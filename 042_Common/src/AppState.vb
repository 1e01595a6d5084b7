''' <summary>
''' Coarse program status; Error, declared first, is the default value.
''' </summary>
Public Enum AppState
    [Error]
    Inactive
    InProgress
End Enum
