Namespace Common.VB.Data.Entities
''' <summary>
''' Work order (ArbAuf.Arbeitsauftraege; read and written by ArbeitsauftragRepository).
''' </summary>
Public Class Arbeitsauftrag
	Inherits Common.VB.Classes.PropertyChangedBase

	Private _RecordNr As Integer
	Public Property RecordNr() As Integer
		Get
			Return Me._RecordNr
		End Get
		Set(value As Integer)
			If value = _RecordNr Then Exit Property
			Me._RecordNr = value
			OnPropertyChanged(NameOf(RecordNr))
		End Set
	End Property

	Private _ArbeitsauftragGUID As String = ""
	Public Property ArbeitsauftragGUID() As String
		Get
			Return Me._ArbeitsauftragGUID
		End Get
		Set(value As String)
			If value = _ArbeitsauftragGUID Then Exit Property
			Me._ArbeitsauftragGUID = value
			OnPropertyChanged(NameOf(ArbeitsauftragGUID))
		End Set
	End Property

	Private _DokumentGUID As String = ""
	Public Property DokumentGUID() As String
		Get
			Return Me._DokumentGUID
		End Get
		Set(value As String)
			If value = _DokumentGUID Then Exit Property
			Me._DokumentGUID = value
			OnPropertyChanged(NameOf(DokumentGUID))
		End Set
	End Property

	Private _ArbAufRubrikGUID As String = ""
	Public Property ArbAufRubrikGUID() As String
		Get
			Return Me._ArbAufRubrikGUID
		End Get
		Set(value As String)
			If value = _ArbAufRubrikGUID Then Exit Property
			Me._ArbAufRubrikGUID = value
			OnPropertyChanged(NameOf(ArbAufRubrikGUID))
		End Set
	End Property

	Private _AdresseKey As String = ""
	Public Property AdresseKey() As String
		Get
			Return Me._AdresseKey
		End Get
		Set(value As String)
			If value = _AdresseKey Then Exit Property
			Me._AdresseKey = value
			OnPropertyChanged(NameOf(AdresseKey))
		End Set
	End Property

	Private _AuftragKey As String = ""
	Public Property AuftragKey() As String
		Get
			Return Me._AuftragKey
		End Get
		Set(value As String)
			If value = _AuftragKey Then Exit Property
			Me._AuftragKey = value
			OnPropertyChanged(NameOf(AuftragKey))
		End Set
	End Property

End Class
End Namespace
