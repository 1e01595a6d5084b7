Namespace Common.VB.Data.Entities
''' <summary>
''' Appointment of a work order (ArbAuf.Termine; read and written by ArbAufTerminRepository).
''' </summary>
Public Class ArbAufTermin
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

	Private _ArbAufTerminGUID As String = ""
	Public Property ArbAufTerminGUID() As String
		Get
			Return Me._ArbAufTerminGUID
		End Get
		Set(value As String)
			If value = _ArbAufTerminGUID Then Exit Property
			Me._ArbAufTerminGUID = value
			OnPropertyChanged(NameOf(ArbAufTerminGUID))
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

	Private _DatumZeit As Date = #1/1/1900#
	Public Property DatumZeit() As Date
		Get
			Return Me._DatumZeit
		End Get
		Set(value As Date)
			If value = _DatumZeit Then Exit Property
			Me._DatumZeit = value
			OnPropertyChanged(NameOf(DatumZeit))
		End Set
	End Property

End Class
End Namespace
