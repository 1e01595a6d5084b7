' Holds one parsed T line, whose kind is always "T"; Langtextnummer and Zeilennummer place this
' Langtext piece within its long text.
Namespace Classes
Public Class DatanormZeileTSatz
	Implements Interfaces.IDatanormZeile

	Public ReadOnly Property ZeilenArt As String Implements Interfaces.IDatanormZeile.ZeilenArt
		Get
			Return "T"
		End Get
	End Property
	Public Property VerarbeitungsKz As String Implements Interfaces.IDatanormZeile.VerarbeitungsKz
	Public Property Langtextnummer As String
	Public Property Zeilennummer As Integer
	Public Property Langtext As String
End Class
End Namespace
