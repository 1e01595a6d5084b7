' A plain holder pairing a module name with an integer index.
Namespace Classes
	Public Class DataObjectModul
		Public Property ModulName As String
		Public Property ModulIndex As Integer
	End Class
End Namespace
