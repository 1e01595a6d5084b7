' Update states with explicit values 0 to 3; an uninitialized variable reads as None.
Namespace Common.VB.Data.Entities
Public Enum EnumPASUpdateState
	None = 0
	[Error] = 1
    Success = 2
    InProgress = 3
End Enum
End Namespace
