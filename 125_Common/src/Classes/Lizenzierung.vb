' Loads a licence-check assembly from a given folder at run time, creates its licensing object
' through the ILizenzierung interface, and uses it to register a module number and tell the user
' the outcome. LizenzierungLaden loads and initialises the object and reports every failure
' through an error string instead of throwing. The LizenzPruefung overloads build on it and show
' any load error, the object's LastError text or an exception in a message box. The owner of that
' box is a WinForms handle, no window, or a WPF window converted to a handle. The licensing object
' is handed back through a ByRef parameter so callers can keep using it after the check.
Imports LIC_Check_Interfaces
Imports System.IO
Imports System.Reflection

Namespace Classes
Friend Class Lizenzierung

	''' <summary>
	''' Lädt die Lizenzierung zur Nutzung.
	''' </summary>
	Public Shared Function LizenzierungLaden(ByVal pstrLicCheckDllDir As String, ByVal pstrJETDBDir As String, ByVal pstrSQLServer As String, ByVal pstrSQLUser As String, ByVal pstrSQLPassword As String, ByRef prefstrErrMsg As String) As ILizenzierung

		' Stays Nothing unless every step succeeds, so the caller gets either a ready object or
		' Nothing plus a message in prefstrErrMsg.
		Dim lLiz As ILizenzierung = Nothing
		' Cleared first so that an empty string on return means success; LizenzPruefung tests
		' exactly that.
		prefstrErrMsg = ""

		Try

			Dim lstrLicDll As String = Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")

			' Checked up front so a missing file becomes a FileNotFoundException carrying the full
			' path, which the Catch below turns into the error text.
			If File.Exists(lstrLicDll) = False Then
				Throw New FileNotFoundException("Lizenz-Modul nicht gefunden.", lstrLicDll)
			End If

			Dim ass As Assembly = Assembly.UnsafeLoadFrom(lstrLicDll)
			' If GetType finds no type of this name it returns Nothing and CreateInstance throws;
			' a type not implementing ILizenzierung fails the DirectCast; both cases end in the
			' Catch.
			Dim LizenzierungLocal As ILizenzierung = DirectCast(Activator.CreateInstance(ass.GetType("LIC_Check.Lizenzierung")), ILizenzierung)
			LizenzierungLocal.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)

			' Init reports problems through LastError rather than by throwing; a non-empty
			' LastError leaves lLiz as Nothing, so a half-initialised object is not returned.
			If String.IsNullOrEmpty(LizenzierungLocal.LastError) = False Then
				prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbNewLine & _
							   LizenzierungLocal.LastError
				Exit Try
			End If

			lLiz = LizenzierungLocal

			Exit Try
		Catch ex As Exception
			' Any failure while loading, creating or initialising becomes the error text, and lLiz
			' stays Nothing.
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try

		Return lLiz

	End Function  'LizenzierungLaden

	''' <summary>
	''' Lizenzprüfung durchführen. Prüfen, ob das Modul genutzt werden darf.
	''' </summary>
	Public Shared Function LizenzPruefung(ByVal pstrLicCheckDllDir As String, ByVal pstrJETDBDir As String, ByVal pstrSQLServer As String, ByVal pstrSQLPasswort As String, ByVal pstrSQLUser As String, ByVal pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean

		Dim lwinParentWin As IWin32Window = Nothing
		' Delegates with no owner window, so any message box appears unparented.
		Return LizenzPruefung(lwinParentWin, pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)

	End Function

	''' <summary>
	''' 	Lizenzprüfung durchführen. Prüfen, ob das Modul genutzt werden darf.
	''' </summary>
	''' <param name="pParentWindow">Als Übergabeparameter wird der Handle des Parent-Windows benötigt.</param>
	''' <returns>Boolean result</returns>
	Public Shared Function LizenzPruefung(ByVal pParentWindow As IWin32Window, ByVal pstrLicCheckDllDir As String, ByVal pstrJETDBDir As String, ByVal pstrSQLServer As String, ByVal pstrSQLPasswort As String, ByVal pstrSQLUser As String, ByVal pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean

		LizenzPruefung = False

		' Reset so the caller's variable only holds an object loaded by this call.
		prefLizenzierung = Nothing

		Try

			Dim lstrErrMsg As String = ""

			' This overload takes the password before the user, while LizenzierungLaden takes the
			' user first, so the two are passed here in swapped positions.
			prefLizenzierung = LizenzierungLaden(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPasswort, lstrErrMsg)
			' A non-empty message means prefLizenzierung is Nothing, so the check stops after
			' showing it and returns False.
			If String.IsNullOrEmpty(lstrErrMsg) = False Then
				If Not IsNothing(pParentWindow) Then
					MessageBox.Show(pParentWindow, lstrErrMsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Exit Try
				Else
					MessageBox.Show(lstrErrMsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Exit Try
				End If
			End If

			Dim lintLicStatus As Integer = prefLizenzierung.ModulRegistrieren(pintModulNr)

			' A message is shown only when LastError has text; a non-zero status with an empty
			' LastError fails without any message.
			If String.IsNullOrEmpty(prefLizenzierung.LastError) = False Then

				Dim lstrLizCheck_Msg As String = prefLizenzierung.LastError
				Dim lstrCaption As String = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
				Dim limgIcon As MessageBoxIcon

				' Icon by status: 0 gives information, negative gives error, positive gives
				' exclamation; for example, status 2 with text shows a warning and the function
				' still returns False.
				Select Case lintLicStatus

					Case 0
						limgIcon = MessageBoxIcon.Information

					Case Is < 0
						limgIcon = MessageBoxIcon.Error

					Case Else
						limgIcon = MessageBoxIcon.Exclamation

				End Select

				If Not IsNothing(pParentWindow) Then
					MessageBox.Show(pParentWindow, lstrLizCheck_Msg, lstrCaption, MessageBoxButtons.OK, limgIcon)
				Else
					MessageBox.Show(lstrLizCheck_Msg, lstrCaption, MessageBoxButtons.OK, limgIcon)
				End If

			End If

			' Only status 0 passes; any other value leaves the result False, even after a message
			' was shown.
			If lintLicStatus <> 0 Then Exit Try

			LizenzPruefung = True

		Catch ex As Exception
			' Exceptions, for example from ModulRegistrieren or ModulName, are shown and the
			' function returns False.
			If Not IsNothing(pParentWindow) Then
				MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		End Try

	End Function  'LizenzPruefung

	''' <summary>
	''' Lizenzprüfung durchführen. Prüfen, ob das Modul genutzt werden darf.
	''' </summary>
	''' <param name="pParentWindow">Als Übergabeparameter wird der Handle des Parent-Windows benötigt.</param>
	Public Shared Function LizenzPruefung(ByVal pParentWindow As System.Windows.Window, ByVal pstrLicCheckDllDir As String, ByVal pstrJETDBDir As String, ByVal pstrSQLServer As String, ByVal pstrSQLPasswort As String, ByVal pstrSQLUser As String, ByVal pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean

		LizenzPruefung = False

		Try

			' With no WPF window the wrapper stays Nothing and the delegated call shows unparented
			' boxes; prefLizenzierung is reset by that call, not here.
			Dim mwinParentWin As Win32WindowWrapper = Nothing
			If Not IsNothing(pParentWindow) Then
				' WindowInteropHelper exposes the Win32 handle of the WPF window so the
				' WinForms-based overload can use it as owner.
				Dim lwih As New System.Windows.Interop.WindowInteropHelper(pParentWindow)
				mwinParentWin = New Win32WindowWrapper(lwih.Handle)
			End If

			LizenzPruefung = LizenzPruefung(mwinParentWin, pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)

		Catch ex As Exception
			' Errors raised here are shown with the WPF MessageBox and the WPF window as owner,
			' unlike the WinForms boxes used by the delegated overload.
			If Not IsNothing(pParentWindow) Then
				System.Windows.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
			Else
				System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
			End If
		End Try

	End Function  'LizenzPruefung

End Class
End Namespace
