' Raises INotifyPropertyChanged notifications for derived classes through OnPropertyChanged, which
' PropertyChangedEnabled can silence. In DEBUG builds it first checks the name against the
' object's properties through TypeDescriptor.
Imports System.ComponentModel

Namespace Common.VB.Classes
Public Class PropertyChangedBase
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	''' <summary>
	''' When False, OnPropertyChanged still runs the name check but raises no event.
	''' </summary>
	Public PropertyChangedEnabled As Boolean = True

#Region " Constructor "

	Public Sub New()
	End Sub

#End Region

#Region " Raise PropertyChanged Event "

	Public Property PropertyNameVerificationEnabled As Boolean = True

	Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)
		If PropertyNameVerificationEnabled Then VerifyPropertyName(pstrPropertyName)

		If PropertyChangedEnabled Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
		End If
	End Sub

	''' <summary>
	''' Conditional DEBUG removes every call to this method from builds without the DEBUG symbol, so
	''' release builds skip the lookup.
	''' </summary>
	<Conditional("DEBUG")>
	<DebuggerStepThrough()>
	Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
		' A null or empty name passes the check, since an empty name conventionally signals that
		' all properties changed.
		If Not String.IsNullOrEmpty(pstrPropertyName) And
		   IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then

			Dim strClassName As String = Me.GetType().Name
			Dim strMsg As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & strClassName & """ aufgerufen,"
			strMsg &= " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & strClassName & """."
		End If
	End Sub

#End Region

End Class
End Namespace
