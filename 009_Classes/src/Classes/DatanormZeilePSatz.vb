' Holds one parsed P line, whose kind is always "P", with its processing flag and the article
' entries it carries; the second class holds one discount as flag, group and rate.
Namespace Classes
Public Class DatanormZeilePSatz
	Implements Interfaces.IDatanormZeile

	Private _VerarbeitungsKz As String
	Public ReadOnly Property ZeilenArt As String Implements Interfaces.IDatanormZeile.ZeilenArt
		Get
			Return "P"
		End Get
	End Property

	Public Property VerarbeitungsKz As String Implements Interfaces.IDatanormZeile.VerarbeitungsKz
		Get
			Return _VerarbeitungsKz
		End Get
		Set(value As String)
			_VerarbeitungsKz = value
		End Set
	End Property
	Public Property Artikel As List(Of DatanormZeilePSatzArtikel) = New List(Of DatanormZeilePSatzArtikel)
End Class

Public Class DatanormZeilePSatzRabatt
	Public Property RabattKz As RabattKz
	Public Property RabattGruppe As String
	Public Property Rabatt As Double
End Class

End Namespace
