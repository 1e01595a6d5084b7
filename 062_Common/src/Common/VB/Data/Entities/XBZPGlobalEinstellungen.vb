' Holds one integer setting and raises OnPropertyChanged from the base class, using the name
' constant, only when the stored value actually changes.
Namespace Common.VB.Data.Entities
Public Class XBZPGlobalEinstellungen
	Inherits EinstellungenBase

#Region "Properties"

	''' <summary>
	''' Starts at 0 until a company is set.
	''' </summary>
	Private _Letzte_Firma As Integer = 0
	Public Property Letzte_Firma() As Integer
		Get
			Return Me._Letzte_Firma
		End Get
		Set(value As Integer)
			' An equal value leaves early, so no change notification is raised.
			If value = _Letzte_Firma Then Exit Property
			Me._Letzte_Firma = value
			OnPropertyChanged(Letzte_FirmaPropertyName)
		End Set
	End Property
	Public Const Letzte_FirmaPropertyName As String = "Letzte_Firma"

#End Region 'Properties


End Class
End Namespace
