' Update states with fixed codes, where None (0) is the default value.
Namespace Common.VB.Data.Entities

    Public Enum EnumPASUpdateState
        None = 0
        [Error] = 1
        Success = 2
        InProgress = 3
    End Enum

End Namespace
