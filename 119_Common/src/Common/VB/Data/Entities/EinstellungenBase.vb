' Exposes a list of Einstellung records that is created with the instance and is read-only only as
' a reference; callers can still add and remove items.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class EinstellungenBase
	Inherits PropertyChangedBase

	Private _OriginalEinstellungen As List(Of Einstellung) = New List(Of Einstellung)

	Public ReadOnly Property OriginalEinstellungen As List(Of Einstellung)
		Get
			Return _OriginalEinstellungen
		End Get
	End Property

End Class
End Namespace
