' Base class that raises PropertyChanged for derived classes through OnPropertyChanged.
' OnPropertyChanged first checks the name in DEBUG builds, then raises the event unless
' PropertyChangedEnabled has been set to False.
Imports System.ComponentModel

Namespace Common.VB.Classes
Public Class PropertyChangedBase
	Implements INotifyPropertyChanged

	'Zum abschalten bspw. bei Tagesanfang -> OnPropertyChanged
	Public PropertyChangedEnabled As Boolean = True

	' --- Eventdefinitionen ---
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	' --- Properties ---
	Private _PropertyNameVerificationEnabled As Boolean = True
	Public Property PropertyNameVerificationEnabled As Boolean
		Get
			Return _PropertyNameVerificationEnabled
		End Get
		Set(ByVal pbolValue As Boolean)
			_PropertyNameVerificationEnabled = pbolValue
		End Set
	End Property

	' --- Verwaltungsroutinen ---
	Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)
		' The name check runs even while events are switched off.
		If PropertyNameVerificationEnabled = True Then VerifyPropertyName(pstrPropertyName)
		If PropertyChangedEnabled = True Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
		End If
	End Sub
	''' <summary>
	''' Because of Conditional("DEBUG"), calls to this method are left out when DEBUG is not
	''' defined.
	''' </summary>
	<Conditional("DEBUG"), DebuggerStepThrough()>
	Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
		' A null or empty name passes. Any other name must match a property that TypeDescriptor
		' reports for this instance.
		If (Not String.IsNullOrEmpty(pstrPropertyName) And IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) = True) Then
			Dim strTypeName As String = Me.GetType().Name
			Dim strMsg As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & strTypeName & """ aufgerufen,"
			strMsg = strMsg & " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & strTypeName & """."
		End If
	End Sub

End Class
End Namespace
