' Holds one record with two text keys, Bereich and BezugAuf, plus FirmenNr, a Löschen flag, a
' record number, and a nullable timestamp with the name of who set it. The string setters turn
' Nothing into "" and cut the value to 100 characters with Left. The numeric and Boolean setters
' compare directly. Every setter stores the value and passes the matching name constant to
' OnPropertyChanged only when it actually changed.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class TeltaLiaCloudGlobalSynchro
	Inherits PropertyChangedBase

    Public Const BereichMaxLen As Integer = 100
	Public Const BereichPropertyName As String = "Bereich"
	Public Const BezugAufMaxLen As Integer = 100
	Public Const BezugAufPropertyName As String = "BezugAuf"
	Public Const FirmenNrPropertyName As String = "FirmenNr"
	Public Const LöschenPropertyName As String = "Löschen"
	Public Const RecordNrPropertyName As String = "RecordNr"
	Public Const SynchronisiertAmPropertyName As String = "SynchronisiertAm"
	Public Const SynchronisiertVonMaxLen As Integer = 100
	Public Const SynchronisiertVonPropertyName As String = "SynchronisiertVon"

	Private _Bereich As String = ""
	Private _BezugAuf As String = ""
	Private _FirmenNr As Integer = 0
	Private _Löschen As Boolean = False
	Private _RecordNr As Integer = 0
	Private _SynchronisiertAm As Date? = Nothing
	Private _SynchronisiertVon As String = ""

	Public Property Bereich() As String
		Get
			Return _Bereich
		End Get
		Set(ByVal value As String)
			' Values longer than 100 characters keep their first 100. Inputs differing only after
			' that point compare equal.
			Dim newValue As String = Left(If(value, ""), BereichMaxLen)
			If Not String.Equals(newValue, _Bereich) Then
				_Bereich = newValue
				OnPropertyChanged(BereichPropertyName)
			End If
		End Set
	End Property

	Public Property BezugAuf() As String
		Get
			Return _BezugAuf
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), BezugAufMaxLen)
			If Not String.Equals(newValue, _BezugAuf) Then
				_BezugAuf = newValue
				OnPropertyChanged(BezugAufPropertyName)
			End If
		End Set
	End Property

	Public Property FirmenNr() As Integer
		Get
			Return _FirmenNr
		End Get
		Set(ByVal value As Integer)
			' Default 0. Only a different integer stores the value and notifies.
			If value <> _FirmenNr Then
				_FirmenNr = value
				OnPropertyChanged(FirmenNrPropertyName)
			End If
		End Set
	End Property

	Public Property Löschen() As Boolean
		Get
			Return _Löschen
		End Get
		Set(ByVal value As Boolean)
			' Starts False, so assigning False to a fresh instance raises no notification.
			If value <> _Löschen Then
				_Löschen = value
				OnPropertyChanged(LöschenPropertyName)
			End If
		End Set
	End Property

	Public Property RecordNr() As Integer
		Get
			Return _RecordNr
		End Get
		Set(ByVal value As Integer)
			If value <> _RecordNr Then
				_RecordNr = value
				OnPropertyChanged(RecordNrPropertyName)
			End If
		End Set
	End Property

	Public Property SynchronisiertAm() As Date?
        Get
            Return _SynchronisiertAm
        End Get
        Set(ByVal value As Date?)
            ' Nullable.Equals treats two Nothing values as equal and Nothing against a date as different.
            ' So assigning Nothing notifies only when the field holds a date, and
            ' two equal dates do not notify.
            If Not Nullable.Equals(value, _SynchronisiertAm) Then
                _SynchronisiertAm = value
                OnPropertyChanged(SynchronisiertAmPropertyName)
            End If
        End Set
    End Property

	Public Property SynchronisiertVon() As String
		Get
			Return _SynchronisiertVon
		End Get
		Set(ByVal value As String)
			' Cut to 100 characters before the comparison, like Bereich and BezugAuf.
			Dim newValue As String = Left(If(value, ""), SynchronisiertVonMaxLen)
			If Not String.Equals(newValue, _SynchronisiertVon) Then
				_SynchronisiertVon = newValue
				OnPropertyChanged(SynchronisiertVonPropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
