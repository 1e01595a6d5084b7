Namespace Common.VB.Data.Entities
''' <summary>
''' Category of work orders (ArbAuf.Rubriken; read and written by ArbAufRubrikRepository).
''' </summary>
Public Class ArbAufRubrik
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

	Private _Bezeichnung As String = ""
	Public Property Bezeichnung() As String
		Get
			Return Me._Bezeichnung
		End Get
		Set(value As String)
			If value = _Bezeichnung Then Exit Property
			Me._Bezeichnung = value
			OnPropertyChanged(NameOf(Bezeichnung))
		End Set
	End Property

	Private _Farbe As String = ""
	Public Property Farbe() As String
		Get
			Return Me._Farbe
		End Get
		Set(value As String)
			If value = _Farbe Then Exit Property
			Me._Farbe = value
			OnPropertyChanged(NameOf(Farbe))
		End Set
	End Property

	Private _KurzBezeichnung As String = ""
	Public Property KurzBezeichnung() As String
		Get
			Return Me._KurzBezeichnung
		End Get
		Set(value As String)
			If value = _KurzBezeichnung Then Exit Property
			Me._KurzBezeichnung = value
			OnPropertyChanged(NameOf(KurzBezeichnung))
		End Set
	End Property

End Class
End Namespace
