' Holds the display state of one document (name, folder path, category, project number and search
' term, repair flag, transfer status) in its own fields instead of wrapping an entity. String
' setters turn Nothing into "" before comparing and raise PropertyChanged through the inherited
' OnPropertyChanged only on a real change, so getters never return Nothing.
Imports Common.VB.Classes

Namespace ViewModels
Public Class DokumentInfoViewModel
	Inherits PropertyChangedBase

#Region "Constants"

	Public Const DokumentNamePropertyName As String = "DokumentName"
	Public Const DokumentPfadPropertyName As String = "DokumentPfad"
	Public Const IstReparaturPropertyName As String = "IstReparatur"
	Public Const KategoriePropertyName As String = "Kategorie"
	Public Const ProjektNrPropertyName As String = "ProjektNr"
	Public Const ProjektSuchbegriffPropertyName As String = "ProjektSuchbegriff"
	Public Const UebertragungsstatusPropertyName As String = "Uebertragungsstatus"

#End Region

#Region "Member variables"

	''' <summary>
	''' Starting at "" keeps the rule that no string property ever holds Nothing, so callers may use
	''' the values without null checks.
	''' </summary>
	Private _DokumentName As String = ""

	Private _DokumentPfad As String = ""

	Private _IstReparatur As Boolean = False

	Private _Kategorie As String = ""

	Private _ProjektNr As String = ""

	Private _ProjektSuchbegriff As String = ""

	Private _Uebertragungsstatus As String = ""

#End Region

#Region "Properties"

	Public Property DokumentName As String
		Get
			Return _DokumentName
		End Get
		Set(value As String)
			' Because of this coercion, assigning Nothing while the value is already "" raises no
			' event.
			value = If(value, "")
			If Not String.Equals(value, _DokumentName) Then
				_DokumentName = value
				OnPropertyChanged(DokumentNamePropertyName)
			End If
		End Set
	End Property

	Public Property DokumentPfad As String
		Get
			Return _DokumentPfad
		End Get
		Set(value As String)
			' All trailing backslashes are removed before comparing, e.g. "C:\Docs\\" becomes
			' "C:\Docs" and a lone "\" becomes ""; assigning "C:\Docs\" when "C:\Docs" is stored
			' therefore raises nothing.
			value = If(value, "").TrimEnd("\"c)
			If Not String.Equals(value, _DokumentPfad) Then
				_DokumentPfad = value
				OnPropertyChanged(DokumentPfadPropertyName)
			End If
		End Set
	End Property

	Public Property IstReparatur As Boolean
		Get
			Return _IstReparatur
		End Get
		Set(value As Boolean)
			' A plain value comparison; setting the flag to its current value raises no event.
			If value <> _IstReparatur Then
				_IstReparatur = value
				OnPropertyChanged(IstReparaturPropertyName)
			End If
		End Set
	End Property

	Public Property Kategorie As String
		Get
			Return _Kategorie
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _Kategorie) Then
				_Kategorie = value
				OnPropertyChanged(KategoriePropertyName)
			End If
		End Set
	End Property

	Public Property ProjektNr As String
		Get
			Return _ProjektNr
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _ProjektNr) Then
				_ProjektNr = value
				OnPropertyChanged(ProjektNrPropertyName)
			End If
		End Set
	End Property

	Public Property ProjektSuchbegriff As String
		Get
			Return _ProjektSuchbegriff
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _ProjektSuchbegriff) Then
				_ProjektSuchbegriff = value
				OnPropertyChanged(ProjektSuchbegriffPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Same rule as the other strings: the status is kept as free text and is not checked against
	''' any set of allowed values.
	''' </summary>
	Public Property Uebertragungsstatus As String
		Get
			Return _Uebertragungsstatus
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _Uebertragungsstatus) Then
				_Uebertragungsstatus = value
				OnPropertyChanged(UebertragungsstatusPropertyName)
			End If
		End Set
	End Property

#End Region

End Class
End Namespace
