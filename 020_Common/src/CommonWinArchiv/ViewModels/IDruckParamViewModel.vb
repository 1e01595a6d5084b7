Imports CommonWinArchiv.Classes

Namespace CommonWinArchiv.ViewModels
	''' <summary>
	''' Out makes this covariant, so it can be used as IDruckParamViewModel(Of IDruckParam).
	''' </summary>
	Public Interface IDruckParamViewModel(Of Out TDruckParam As IDruckParam)
		Function Validate() As Boolean
	End Interface
End Namespace
