' Holds a text string for binding and derives from it whether the text is RTF; setting Text raises
' change notifications for both Text and IstRtfText.
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels


	''' <summary>
	''' ViewModel für Text mit Formatierung
	''' </summary>
	Public Class TextViewModel : Inherits Common.VB.Classes.PropertyChangedBase


#Region " Constants "

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const IstRtfTextPropertyName As String = "IstRtfText"

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const TextPropertyName As String = "Text"

#End Region


#Region " Fields "

		Private _Text As String = ""

#End Region


#Region " Abhängige Eigenschaften "

		Public ReadOnly Property IstRtfText As Boolean
			Get
				If String.IsNullOrEmpty(Me.Text) Then
					Return False
				Else
					' Left returns the whole string when it is shorter than five characters, so a
					' short text such as "{\rt" yields False instead of throwing.
					Return Microsoft.VisualBasic.Left(Me.Text, 5) = "{\rtf"
				End If
			End Get
		End Property

		Public Property Text As String
			Get
				Return _Text
			End Get
			Set(value As String)
				If value <> _Text Then
					_Text = value
					OnPropertyChanged(TextPropertyName)
					' IstRtfText has no field of its own, so bindings learn that it changed only
					' through this second notification.
					OnPropertyChanged(IstRtfTextPropertyName)
				End If
			End Set
		End Property

#End Region


	End Class

End Namespace
