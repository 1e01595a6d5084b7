Imports System.ComponentModel
Imports System.Diagnostics

Namespace Common.VB.Classes
	''' <summary>Handy implementation of INotifyPropertyChanged</summary>
	Public Class PropertyChangedBase
		Implements INotifyPropertyChanged

#Region "Events"
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

		Public Sub New()
			'PropertyChanged-Event abschalten?
			Me.PropertyChangedEnabled = True
			'Default für PropertyNameVerificationEnabled
			Me.PropertyNameVerificationEnabled = True
		End Sub

		''' <summary>
		''' This is a plain field, so toggling it raises no notification itself. While it is False,
		''' OnPropertyChanged raises nothing.
		''' </summary>
		Public PropertyChangedEnabled As Boolean

		Private _PropertyNameVerificationEnabled As Boolean
		''' <remarks>Set false to avoid unnecessary attachment of debug symbols to release code</remarks>
		Public Property PropertyNameVerificationEnabled() As Boolean
			Get
				Return _PropertyNameVerificationEnabled
			End Get
			Set(ByVal value As Boolean)
				_PropertyNameVerificationEnabled = value
			End Set
		End Property

		''' <summary>Raises the PropertyChanged-Event, if not disabled by the developer</summary>
		''' <param name="pstrPropertyName">Exact name of the property (use CharacterString only)</param>
		Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)
			' Verification runs only in DEBUG builds. In release builds this flag has no effect.
			If PropertyNameVerificationEnabled = True Then
#If DEBUG Then
				' The Conditional attribute on VerifyPropertyName also removes this call from
				' non-DEBUG builds.
				VerifyPropertyName(pstrPropertyName)
#End If
			End If
			If PropertyChangedEnabled = True Then
				'Das Event wird nur ausgelöst, wenn es auch Listener gibt
				RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
			End If
		End Sub

		''' <summary>Verifys the Propertyname against the children reflection object</summary>
		''' <remarks>Makes a difference between debug and release build</remarks>
		<Conditional("DEBUG")>
		<DebuggerStepThrough>
		Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
			' An empty or Nothing name is skipped, because PropertyChangedEventArgs with an empty
			' name means all properties changed. Names are matched against the TypeDescriptor
			' properties of the runtime type, so properties of derived classes count.
			If String.IsNullOrEmpty(pstrPropertyName) = False And IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then
				Dim strTypeToString As String = Me.GetType.Name
				Dim strMessage As System.Text.StringBuilder = New System.Text.StringBuilder()
				strMessage.Append("OnPropertyChanged(""" + pstrPropertyName + """) wurde in der Klasse """ + strTypeToString + """ aufgerufen,")
				strMessage.Append(" aber die Property """ + pstrPropertyName + """ existiert nicht in der Klasse """ + strTypeToString + """.")
			End If
		End Sub
	End Class
End Namespace
