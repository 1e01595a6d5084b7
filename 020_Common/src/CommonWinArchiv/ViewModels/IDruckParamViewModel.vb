' Covariant (Out) view model contract exposing an IDruckParam model, Validate and validation error
' text.
Imports CommonWinArchiv.Classes

Namespace CommonWinArchiv.ViewModels
	Public Interface IDruckParamViewModel(Of Out TDruckParam As IDruckParam)
		ReadOnly Property Model As TDruckParam
		ReadOnly Property ValidationErrors As String
		Function Validate() As Boolean
	End Interface
End Namespace
