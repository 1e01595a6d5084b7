' Holds one working-time group record as a change-notifying entity, with eleven values each kept
' in a private field behind a property. Each setter stores the incoming value and calls
' OnPropertyChanged with the matching name constant only when its comparison does not report
' equality. Text setters clip the value to a fixed length before comparing. The creation and edit
' timestamps are nullable, so an unset time is Nothing rather than a default date.
Namespace Common.VB.Data.Entities

	Public Class ArbeitszeitGruppe
		Inherits Classes.PropertyChangedBase
'''<summary>Maximale Lnge fr Angelegt wer (ArbeitszeitGruppe)</summary>
		Public Const AngelegtWerMaxLen = 100

'''<summary>Maximale Lnge fr Arbeitszeit Gruppen Guid (ArbeitszeitGruppe)</summary>
		Public Const ArbeitszeitGruppenGuidMaxLen = 36

'''<summary>Maximale Lnge fr Bearbeitet wer (ArbeitszeitGruppe)</summary>
		Public Const BearbeitetWerMaxLen = 100

'''<summary>Maximale Lnge fr Bemerkung (ArbeitszeitGruppe)</summary>
		Public Const BemerkungMaxLen = 255

'''<summary>Maximale Lnge fr Bezeichnung (ArbeitszeitGruppe)</summary>
		Public Const BezeichnungMaxLen = 100

'''<summary>Maximale Lnge fr Lohnart Nummer (ArbeitszeitGruppe)</summary>
		Public Const LohnartNummerMaxLen = 4

'''<summary>Maximale Lnge fr Standard Projekt (ArbeitszeitGruppe)</summary>
		Public Const StandardProjektMaxLen = 8

#Region "PropertyName Konstanten"
		''' <summary>
		''' These names are passed to OnPropertyChanged, and each equals its property's name, so a
		''' rename must update both.
		''' </summary>
		Public Const AngelegtWannPropertyName As String = "AngelegtWann"
		Public Const AngelegtWerPropertyName As String = "AngelegtWer"
		Public Const AnzeigeInWinPlanerPropertyName As String = "AnzeigeInWinPlaner"
		Public Const ArbeitszeitGruppenGuidPropertyName As String = "ArbeitszeitGruppenGuid"
		Public Const BearbeitetWannPropertyName As String = "BearbeitetWann"
		Public Const BearbeitetWerPropertyName As String = "BearbeitetWer"
		Public Const BemerkungPropertyName As String = "Bemerkung"
		Public Const BezeichnungPropertyName As String = "Bezeichnung"
		Public Const LohnartNummerPropertyName As String = "LohnartNummer"
		Public Const RecordNrPropertyName As String = "RecordNr"
		Public Const StandardProjektPropertyName As String = "StandardProjekt"
#End Region

#Region "Membervariablen"
		''' <summary>
		''' Fields start as empty text, False, 0 or a date without value, and these initial values
		''' are set without any notification.
		''' </summary>
		Private _AngelegtWann As System.Nullable(Of Date) = Nothing
		Private _AngelegtWer As String = ""
		Private _AnzeigeInWinPlaner As Boolean = False
		Private _ArbeitszeitGruppenGuid As String = ""
		Private _BearbeitetWann As System.Nullable(Of Date) = Nothing
		Private _BearbeitetWer As String = ""
		Private _Bemerkung As String = ""
		Private _Bezeichnung As String = ""
		Private _LohnartNummer As String = ""
		Private _RecordNr As Integer = 0
		Private _StandardProjekt As String = ""
#End Region

#Region "Eigenschaften"
		Public Property AngelegtWann() As System.Nullable(Of Date)
			Get
				Return _AngelegtWann
			End Get
			Set(value As System.Nullable(Of Date))
				' = on two Nullable(Of Date) yields Nothing if either side is empty, which
				' GetValueOrDefault reads as False. So setting Nothing while already Nothing still
				' stores and notifies, and only two equal dates are skipped.
				If Not (value = _AngelegtWann).GetValueOrDefault() Then
					_AngelegtWann = value
					OnPropertyChanged(AngelegtWannPropertyName)
				End If
			End Set
		End Property

		Public Property AngelegtWer() As String
			Get
				Return _AngelegtWer
			End Get
			Set(value As String)
				' Left limits the creator text to 100 characters and maps Nothing to an empty
				' string before the comparison. The literal equals AngelegtWerMaxLen but is
				' written separately from it.
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _AngelegtWer) Then
					_AngelegtWer = tmp
					OnPropertyChanged(AngelegtWerPropertyName)
				End If
			End Set
		End Property

		Public Property AnzeigeInWinPlaner() As Boolean
			Get
				Return _AnzeigeInWinPlaner
			End Get
			Set(value As Boolean)
				' This is a Boolean comparison, so a notification is raised only when the flag
				' actually flips.
				If value <> _AnzeigeInWinPlaner Then
					_AnzeigeInWinPlaner = value
					OnPropertyChanged(AnzeigeInWinPlanerPropertyName)
				End If
			End Set
		End Property

		Public Property ArbeitszeitGruppenGuid() As String
			Get
				Return _ArbeitszeitGruppenGuid
			End Get
			Set(value As String)
				' 36 characters is the length of a GUID in its hyphenated text form. Longer input
				' is cut, and the comparison runs on the cut text.
				Dim tmp As String = Left(value, ArbeitszeitGruppenGuidMaxLen)
				If Not String.Equals(tmp, _ArbeitszeitGruppenGuid) Then
					_ArbeitszeitGruppenGuid = tmp
					OnPropertyChanged(ArbeitszeitGruppenGuidPropertyName)
				End If
			End Set
		End Property

		Public Property BearbeitetWann() As System.Nullable(Of Date)
			Get
				Return _BearbeitetWann
			End Get
			Set(value As System.Nullable(Of Date))
				If Not (value = _BearbeitetWann).GetValueOrDefault() Then
					_BearbeitetWann = value
					OnPropertyChanged(BearbeitetWannPropertyName)
				End If
			End Set
		End Property

		Public Property BearbeitetWer() As String
			Get
				Return _BearbeitetWer
			End Get
			Set(value As String)
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _BearbeitetWer) Then
					_BearbeitetWer = tmp
					OnPropertyChanged(BearbeitetWerPropertyName)
				End If
			End Set
		End Property

		Public Property Bemerkung() As String
			Get
				Return _Bemerkung
			End Get
			Set(value As String)
				' Remarks keep at most 255 characters: a 300-character text keeps its first 255,
				' and setting it again causes no second notification.
				Dim tmp As String = Left(value, 255)
				If Not String.Equals(tmp, _Bemerkung) Then
					_Bemerkung = tmp
					OnPropertyChanged(BemerkungPropertyName)
				End If
			End Set
		End Property

		Public Property Bezeichnung() As String
			Get
				Return _Bezeichnung
			End Get
			Set(value As String)
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _Bezeichnung) Then
					_Bezeichnung = tmp
					OnPropertyChanged(BezeichnungPropertyName)
				End If
			End Set
		End Property

		Public Property LohnartNummer() As String
			Get
				Return _LohnartNummer
			End Get
			Set(value As String)
				' Only 4 characters survive, so 12345 is stored as 1234.
				Dim tmp As String = Left(value, 4)
				If Not String.Equals(tmp, _LohnartNummer) Then
					_LohnartNummer = tmp
					OnPropertyChanged(LohnartNummerPropertyName)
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

		Public Property StandardProjekt() As String
			Get
				Return _StandardProjekt
			End Get
			Set(value As String)
				' The default project text is clipped to 8 characters, the same limit that PrjNr
				' has in Arbeitsfortschritt.
				Dim tmp As String = Left(value, 8)
				If Not String.Equals(tmp, _StandardProjekt) Then
					_StandardProjekt = tmp
					OnPropertyChanged(StandardProjektPropertyName)
				End If
			End Set
		End Property
#End Region

	End Class

End Namespace
