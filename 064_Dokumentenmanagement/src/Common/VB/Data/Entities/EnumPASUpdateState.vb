' Four update states; None comes first, so it is the enum's default zero value.
Namespace Common.VB.Data.Entities
	Public Enum EnumPASUpdateState
		None
		[Error]
		[Success]
		[InProgress]
	End Enum
End Namespace
