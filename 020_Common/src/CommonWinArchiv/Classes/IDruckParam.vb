' Declares a change-notifying object with a DruckModul string and Drucken taking a report file
' path.
Imports System.ComponentModel
Imports CommonWinArchiv.ViewModels
Namespace CommonWinArchiv.Classes
	Public Interface IDruckParam
		Inherits INotifyPropertyChanged
		Property DruckModul As String
		Sub Drucken(pstrReportFile As String)
	End Interface
End Namespace
