Namespace Common.VB.Data.Entities
''' <summary>
''' Same notify-on-change pattern as the settings entity. Each constant below must match its
''' property name, since listeners receive that string.
''' </summary>
Public Class VelvelorTransmit
	Inherits Common.VB.Classes.PropertyChangedBase

	Public Const GUIDPropertyName As String = "GUID"
	Public Const KundePropertyName As String = "Kunde"
	Public Const LfdNrPropertyName As String = "LfdNr"
	Public Const RecordNrPropertyName As String = "RecordNr"
	Public Const WebDatumPropertyName As String = "WebDatum"

	Private _GUID As String = ""
	Private _Kunde As String = ""
	Private _LfdNr As Integer = 0
	Private _RecordNr As Integer = 0
	Private _WebDatum As Integer = 0

	''' <summary>
	''' Gets or sets the value of the GUID field.
	''' </summary>
	Public Property GUID As String
		Get
			Return _GUID
		End Get
		Set(value As String)
			' Nothing becomes "", so GUID is never Nothing. No GUID format is checked, and any
			' text is stored.
			value = If(value, "")
			If Not String.Equals(_GUID, value) Then
				_GUID = value
				OnPropertyChanged(GUIDPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the Kunde field.
	''' </summary>
	Public Property Kunde As String
		Get
			Return _Kunde
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_Kunde, value) Then
				_Kunde = value
				OnPropertyChanged(KundePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the LfdNr field.
	''' </summary>
	Public Property LfdNr As Integer
		Get
			Return _LfdNr
		End Get
		Set(value As Integer)
			' There is no uniqueness or sign check, so LfdNr and RecordNr accept any Integer, with
			' 0 as the unset default.
			If value <> _LfdNr Then
				_LfdNr = value
				OnPropertyChanged(LfdNrPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the RecordNr field.
	''' </summary>
	Public Property RecordNr As Integer
		Get
			Return _RecordNr
		End Get
		Set(value As Integer)
			If value <> _RecordNr Then
				_RecordNr = value
				OnPropertyChanged(RecordNrPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the WebDatum field.
	''' </summary>
	Public Property WebDatum As Integer
		Get
			Return _WebDatum
		End Get
		Set(value As Integer)
			' WebDatum is held as an Integer rather than a Date, so it is compared and stored as a
			' plain number.
			If value <> _WebDatum Then
				_WebDatum = value
				OnPropertyChanged(WebDatumPropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
