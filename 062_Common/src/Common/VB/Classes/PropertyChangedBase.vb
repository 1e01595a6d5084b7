Namespace Common.VB.Classes

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Implementiert INotifyPropertyChanged.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Class PropertyChangedBase
		Implements System.ComponentModel.INotifyPropertyChanged

		''' <summary>
		''' Handlers run synchronously on the thread that calls OnPropertyChanged.
		''' </summary>
		Public Event PropertyChanged(sender As Object,
													   e As System.ComponentModel.PropertyChangedEventArgs _
													   ) Implements _
			System.ComponentModel.INotifyPropertyChanged.PropertyChanged


		''' <summary>
		''' Ermöglicht das Ein- und Ausschalten der INotifyPropertyvChanged-Logik, ohne auf das Interface
		''' INotifyPropertyChanged wechseln zu müssen. 
		''' Diese Property ist bewußt öffentlich und nicht über die Interface-Logik abgebildet, damit
		''' sie bei Bedarf auch ohne Typumwandlung gesetzt werden kann.
		''' </summary>
		Public PropertyChangedEnabled As Boolean = True

		''' <summary>
		''' This flag takes effect only in DEBUG builds, because the Conditional attribute on
		''' VerifyPropertyName removes calls to it elsewhere.
		''' </summary>
		Public Property PropertyNameVerificationEnabled As Boolean

		Public Sub New()
			Me.PropertyNameVerificationEnabled = True
		End Sub

		''' <summary>
		''' Diese Methode wird aufgerufen um die PropertyChanged-Benachrichtigung auszulösen.
		''' </summary>
		''' <param name="pstrPropertyName">Der Name der geänderten Property.</param>
		Protected Sub OnPropertyChanged(Optional pstrPropertyName As String = Nothing)
			' Verification runs even while notifications are switched off.
			If Me.PropertyNameVerificationEnabled Then
				VerifyPropertyName(pstrPropertyName)
			End If

			' While switched off, changes are dropped, not queued, and nothing raises them later.
			If Me.PropertyChangedEnabled Then
				' An empty or Nothing name is passed on unchecked. By the INotifyPropertyChanged
				' convention it means that all properties changed.
				RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
			End If
		End Sub

		'''<summary>
		''' Prüft anhand der Typbeschrebung zur Laufzeit ob eine PropertyChanged-Benachrichtigung
		''' mit einem gültigen Propertynamen aus der Klasse erfolgt ist.
		''' Das Prüfung ist nur im Debugmodus aktiv.
		''' </summary>
		''' <param name="pstrPropertyName">Daten, die an den Propertychanged-Handler übergeben wurden
		''' Die Benachrichtigung wird ignoriert, wenn Data.Length=0 ist 
		''' oder der String null ist.</param>
		<System.Diagnostics.Conditional("DEBUG")> <System.Diagnostics.DebuggerStepThrough()> _
		Private Sub VerifyPropertyName(pstrPropertyName As String)
			' Verifizieren ob der angegebene Property-Name aus dieser Klasse stammt.

			If Not String.IsNullOrEmpty(pstrPropertyName) And
			   IsNothing(System.ComponentModel.TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then

				Dim typeName As String = Me.GetType().Name
				Dim resp As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & _
								 typeName & """ aufgerufen,"
				resp += " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & _
						typeName & """."
			End If
		End Sub
	End Class
	
	
End Namespace
