Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels


	''' <summary>
	''' ViewModel für einen Platzhalter mit Höhe und Breite
	''' </summary>
	Public Class PlatzhalterViewModel : Inherits Common.VB.Classes.PropertyChangedBase


#Region " Constants "

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const HeightPropertyName As String = "Height"

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const WidthPropertyName As String = "Width"

#End Region


#Region " Fields "

		''' <summary>
		''' Both sizes start at 0 and accept any Integer, negative values included, without checks.
		''' </summary>
		Private _Height As Integer = 0
		Private _Width As Integer = 0

#End Region


#Region " Abhängige Eigenschaften "

		Public Property Height As Integer
			Get
				Return _Height
			End Get
			Set(value As Integer)
				' Only a real change raises PropertyChanged, so assigning the current value again
				' does not retrigger bindings.
				If value <> _Height Then
					_Height = value
					OnPropertyChanged(HeightPropertyName)
				End If
			End Set
		End Property

		Public Property Width As Integer
			Get
				Return _Width
			End Get
			Set(value As Integer)
				If value <> _Width Then
					_Width = value
					OnPropertyChanged(WidthPropertyName)
				End If
			End Set
		End Property

#End Region


	End Class

End Namespace
