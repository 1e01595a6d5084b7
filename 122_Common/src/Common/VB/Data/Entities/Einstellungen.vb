' Holds settings as change-notifying entities. Einstellung is one stored setting whose setters
' store and notify only when the comparison does not report equality, and EinstellungenBase keeps
' a list of such settings. The setting name and its value are never clipped, only turned from
' Nothing into an empty string, while the user and editor fields are cut to 100 characters.
Namespace Common.VB.Data.Entities

	Public Class Einstellung
		Inherits Classes.PropertyChangedBase
'''<summary>Maximale Lnge fr Geändert wer (Einstellung)</summary>
		Public Const GeändertWerMaxLen = 100

'''<summary>Maximale Lnge fr User ID (Einstellung)</summary>
		Public Const UserIDMaxLen = 100

#Region "PropertyName Konstanten"
		Public Const EinstellungPropertyName As String = "Einstellung"
		Public Const GeändertWannPropertyName As String = "GeändertWann"
		Public Const GeändertWerPropertyName As String = "GeändertWer"
		Public Const RecordNrPropertyName As String = "RecordNr"
		Public Const UserIDPropertyName As String = "UserID"
		Public Const WertPropertyName As String = "Wert"
#End Region

#Region "Membervariablen"
		Private _Einstellung As String = ""
		Private _GeändertWann As System.Nullable(Of Date) = Nothing
		Private _GeändertWer As String = ""
		Private _RecordNr As Integer = 0
		Private _UserID As String = ""
		Private _Wert As String = ""
#End Region

#Region "Eigenschaften"
		Public Property Einstellung() As String
			Get
				Return _Einstellung
			End Get
			Set(value As String)
				' If(value, "") replaces Nothing with an empty string, so the field never holds
				' Nothing and String.Equals always compares two strings. No length limit applies
				' here.
				Dim tmp As String = If(value, "")
				If Not String.Equals(tmp, _Einstellung) Then
					_Einstellung = tmp
					OnPropertyChanged(EinstellungPropertyName)
				End If
			End Set
		End Property

		Public Property GeändertWann() As System.Nullable(Of Date)
			Get
				Return _GeändertWann
			End Get
			Set(value As System.Nullable(Of Date))
				If Not (value = _GeändertWann).GetValueOrDefault() Then
					_GeändertWann = value
					OnPropertyChanged(GeändertWannPropertyName)
				End If
			End Set
		End Property

		Public Property GeändertWer() As String
			Get
				Return _GeändertWer
			End Get
			Set(value As String)
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _GeändertWer) Then
					_GeändertWer = tmp
					OnPropertyChanged(GeändertWerPropertyName)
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

		Public Property UserID() As String
			Get
				Return _UserID
			End Get
			Set(value As String)
				' The user ID is clipped to 100 characters, the same number as UserIDMaxLen.
				Dim tmp As String = Left(value, 100)
				If Not String.Equals(tmp, _UserID) Then
					_UserID = tmp
					OnPropertyChanged(UserIDPropertyName)
				End If
			End Set
		End Property

		Public Property Wert() As String
			Get
				Return _Wert
			End Get
			Set(value As String)
				Dim tmp As String = If(value, "")
				If Not String.Equals(tmp, _Wert) Then
					_Wert = tmp
					OnPropertyChanged(WertPropertyName)
				End If
			End Set
		End Property
#End Region

	End Class

	Public Class EinstellungenBase
		Inherits Classes.PropertyChangedBase

#Region "Membervariablen"
		''' <summary>
		''' The list is created together with the instance, and the read-only property hands out
		''' this same object. Callers can add or remove settings through it but cannot replace the
		''' list.
		''' </summary>
		Private _OriginalEinstellungen As New List(Of Einstellung)
#End Region

#Region "Eigenschaften"
		Public ReadOnly Property OriginalEinstellungen() As List(Of Einstellung)
			Get
				Return _OriginalEinstellungen
			End Get
		End Property
#End Region

	End Class

End Namespace
