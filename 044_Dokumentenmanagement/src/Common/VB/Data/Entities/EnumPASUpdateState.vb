' Four update states with fixed integer codes; None is zero, the default.
Namespace Common.VB.Data.Entities
Public Enum EnumPASUpdateState
    None = 0
    [Error] = 1
    Success = 2
    InProgress = 3
End Enum
End Namespace
