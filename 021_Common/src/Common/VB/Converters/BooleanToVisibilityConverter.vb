' Shows an element for True and collapses it for any other input.
Imports System.Windows

Namespace Common.VB.Converters
Public NotInheritable Class BooleanToVisibilityConverter
	Inherits BooleanConverterBaseClass(Of Visibility)

	Public Sub New()
		MyBase.New(Visibility.Visible, Visibility.Collapsed)
	End Sub

End Class
End Namespace
