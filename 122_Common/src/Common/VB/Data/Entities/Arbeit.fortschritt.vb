' Holds one work-progress record as a change-notifying entity made of thirteen values, each kept
' in a private field behind a public property. Every setter compares the incoming value with the
' stored one. It stores the value and calls OnPropertyChanged from the base class with the
' matching name constant only when that comparison does not report equality. The string setters
' first clip the value to a fixed length, so stored text stays within the MaxLen limits declared
' at the top.
Namespace Common.VB.Data.Entities



	Public Class Arbeitsfortschritt
		Inherits Classes.PropertyChangedBase
'''<summary>Maximale Lnge fr Bearbeitet von (Arbeitsfortschritt)</summary>
		Public Const BearbeitetVonMaxLen = 100

'''<summary>Maximale Lnge fr Erstellt von (Arbeitsfortschritt)</summary>
		Public Const ErstelltVonMaxLen = 100

'''<summary>Maximale Lnge fr Pos Schlssel (Arbeitsfortschritt)</summary>
		Public Const PosSchluesselMaxLen = 32

'''<summary>Maximale Lnge fr PrjNr (Arbeitsfortschritt)</summary>
		Public Const PrjNrMaxLen = 8

#Region "PropertyName Konstanten"
		''' <summary>
		''' These strings are the arguments to OnPropertyChanged, and each equals the name of its
		''' property, so renaming a property means renaming the matching string as well.
		''' </summary>
		Public Const AnzahlMitarbeiterPropertyName As String = "AnzahlMitarbeiter"
		Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
		Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
		Public Const ErstelltAmPropertyName As String = "ErstelltAm"
		Public Const ErstelltVonPropertyName As String = "ErstelltVon"
		Public Const PosSchluesselPropertyName As String = "PosSchluessel"
		Public Const PrjNrPropertyName As String = "PrjNr"
		Public Const ProzentPropertyName As String = "Prozent"
		Public Const RecordNrPropertyName As String = "RecordNr"
		Public Const ReihenfolgePropertyName As String = "Reihenfolge"
		Public Const StundenPropertyName As String = "Stunden"
		Public Const TagesdatumPropertyName As String = "Tagesdatum"
		Public Const VariantePropertyName As String = "Variante"
#End Region

	#Region "Membervariablen"
		''' <summary>
		''' Initial values are empty strings, zeros and dates without a value. A new instance starts
		''' from these without raising any notification, because field initializers bypass the
		''' setters.
		''' </summary>
		Private _AnzahlMitarbeiter As Integer = 0
		Private _BearbeitetAm As System.Nullable(Of Date) = Nothing
		Private _BearbeitetVon As String = ""
		Private _ErstelltAm As System.Nullable(Of Date) = Nothing
		Private _ErstelltVon As String = ""
		Private _PosSchluessel As String = ""
		Private _PrjNr As String = ""
		Private _Prozent As Double = 0.0
		Private _RecordNr As Integer = 0
		Private _Reihenfolge As Integer = 0
		Private _Stunden As Double = 0.0
		Private _Tagesdatum As System.Nullable(Of Date) = Nothing
		Private _Variante As Integer = 0
#End Region

#Region "Eigenschaften"
		Public Property AnzahlMitarbeiter() As Integer
			Get
				Return _AnzahlMitarbeiter
			End Get
			Set(value As Integer)
				' Assigning the value the property already holds does nothing, so only a real
				' change reaches OnPropertyChanged.
				If value <> _AnzahlMitarbeiter Then
					_AnzahlMitarbeiter = value
					OnPropertyChanged(AnzahlMitarbeiterPropertyName)
				End If
			End Set
		End Property

		Public Property BearbeitetAm() As System.Nullable(Of Date)
			Get
				Return _BearbeitetAm
			End Get
			Set(value As System.Nullable(Of Date))
				' Comparing two Nullable(Of Date) with = gives Nothing when either side has no
				' value, and GetValueOrDefault turns that into False. So the value is stored and
				' the change raised whenever either side is empty, including Nothing over Nothing.
				' Only two equal dates are skipped.
				If Not (value = _BearbeitetAm).GetValueOrDefault() Then
					_BearbeitetAm = value
					OnPropertyChanged(BearbeitetAmPropertyName)
				End If
			End Set
		End Property

		Public Property BearbeitetVon() As String
			Get
				Return _BearbeitetVon
			End Get
			Set(value As String)
				' Left keeps at most the first 100 characters, the same number as
				' BearbeitetVonMaxLen, and returns an empty string for Nothing, so a null is
				' stored as empty text. The comparison uses the clipped text, so setting the same
				' 120-character name twice raises the change only the first time.
				Dim tmp As String = Left(value, 100)
				' String.Equals compares ordinally, so a difference in letter case alone counts as
				' a change and notifies.
				If Not String.Equals(tmp, _BearbeitetVon) Then
					_BearbeitetVon = tmp
					OnPropertyChanged(BearbeitetVonPropertyName)
				End If
			End Set
		End Property

		Public Property ErstelltAm() As System.Nullable(Of Date)
			Get
				Return _ErstelltAm
			End Get
			Set(value As System.Nullable(Of Date))
				If Not (value = _ErstelltAm).GetValueOrDefault() Then
					_ErstelltAm = value
					OnPropertyChanged(ErstelltAmPropertyName)
				End If
			End Set
		End Property

		Public Property ErstelltVon() As String
			Get
				Return _ErstelltVon
			End Get
			Set(value As String)
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _ErstelltVon) Then
					_ErstelltVon = tmp
					OnPropertyChanged(ErstelltVonPropertyName)
				End If
			End Set
		End Property

		Public Property PosSchluessel() As String
			Get
				Return _PosSchluessel
			End Get
			Set(value As String)
				' The limit here is read from PosSchluesselMaxLen itself, so changing that
				' constant changes the clip length to match.
				Dim tmp As String = Left(value, PosSchluesselMaxLen)
				If Not String.Equals(tmp, _PosSchluessel) Then
					_PosSchluessel = tmp
					OnPropertyChanged(PosSchluesselPropertyName)
				End If
			End Set
		End Property

		Public Property PrjNr() As String
			Get
				Return _PrjNr
			End Get
			Set(value As String)
				' The literal 8 equals PrjNrMaxLen but is not linked to it: a value such as
				' 1234567890 is stored as 12345678.
				Dim tmp As String = Left(value, 8)
				If Not String.Equals(tmp, _PrjNr) Then
					_PrjNr = tmp
					OnPropertyChanged(PrjNrPropertyName)
				End If
			End Set
		End Property

		Public Property Prozent() As Double
			Get
				Return _Prozent
			End Get
			Set(value As Double)
				' This is a plain Double comparison. NaN never equals itself, so assigning NaN
				' notifies on every set, while 0.0 and -0.0 count as equal and do not notify.
				If value <> _Prozent Then
					_Prozent = value
					OnPropertyChanged(ProzentPropertyName)
				End If
			End Set
		End Property

		Public Property RecordNr() As Integer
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

		Public Property Reihenfolge() As Integer
			Get
				Return _Reihenfolge
			End Get
			Set(value As Integer)
				If value <> _Reihenfolge Then
					_Reihenfolge = value
					OnPropertyChanged(ReihenfolgePropertyName)
				End If
			End Set
		End Property

		Public Property Stunden() As Double
			Get
				Return _Stunden
			End Get
			Set(value As Double)
				If value <> _Stunden Then
					_Stunden = value
					OnPropertyChanged(StundenPropertyName)
				End If
			End Set
		End Property

		Public Property Tagesdatum() As System.Nullable(Of Date)
			Get
				Return _Tagesdatum
			End Get
			Set(value As System.Nullable(Of Date))
				If Not (value = _Tagesdatum).GetValueOrDefault() Then
					_Tagesdatum = value
					OnPropertyChanged(TagesdatumPropertyName)
				End If
			End Set
		End Property

		Public Property Variante() As Integer
			Get
				Return _Variante
			End Get
			Set(value As Integer)
				If value <> _Variante Then
					_Variante = value
					OnPropertyChanged(VariantePropertyName)
				End If
			End Set
		End Property
#End Region

	End Class

End Namespace
