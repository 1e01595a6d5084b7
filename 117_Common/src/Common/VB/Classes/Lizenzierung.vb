' Loads an external licensing module from a DLL and uses it to register a module number, telling
' the user about problems in message boxes. LizenzierungLaden loads the assembly by path, creates
' the type LIC_Check.Lizenzierung through reflection and initialises it with the database
' settings. If anything fails, it returns Nothing and an error message instead of throwing. Every
' LizenzPruefung overload ends in the WinForms variant. A check passes only when registration
' returns zero.
Imports System.IO
Imports LIC_Check_Interfaces

Namespace Common.VB.Classes
	Class Lizenzierung

		''' <summary>
		''' Lizenzierungs-Modul laden
		''' </summary>
		Public Shared Function LizenzierungLaden(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLUser As String, ByVal pstrSQLPassword As String, ByRef prefstrErrMsg As String) As ILizenzierung
			LizenzierungLaden = Nothing
			prefstrErrMsg = ""
			Try
				' The file name is fixed and only the directory changes. Throwing
				' FileNotFoundException here lets the shared Catch build the message, so a missing
				' file is reported like any other load error.
				Dim LicCheckDll As String = Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")
				If Not File.Exists(LicCheckDll) Then
					Throw New FileNotFoundException("Lizenz-Modul nicht gefunden.", LicCheckDll)
				End If
				Dim Assembly = System.Reflection.Assembly.UnsafeLoadFrom(LicCheckDll)
				' If the assembly has no type by that name, GetType returns Nothing and
				' CreateInstance throws, which the Catch turns into the error message.
				Dim LizenzuerungObject As ILizenzierung = Activator.CreateInstance(Assembly.GetType("LIC_Check.Lizenzierung"))
				LizenzuerungObject.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)
				' Init reports failure through LastError rather than an exception. A non-empty
				' value leaves the function result Nothing.
				If Not String.IsNullOrEmpty(LizenzuerungObject.LastError) Then
					prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbCrLf & LizenzuerungObject.LastError
					Exit Function
				End If
				LizenzierungLaden = LizenzuerungObject
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try
		End Function

		''' <summary>
		''' Lizenzprüfung durchführen
		''' </summary>
		Public Shared Function LizenzPruefung(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
			' With Nothing as the owner, the message boxes are shown without a parent window.
			Return LizenzPruefung(CType(Nothing, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)
		End Function

		''' <summary>
		''' Lizenzprüfung durchführen
		''' </summary>
		Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Forms.IWin32Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
			LizenzPruefung = False
			prefLizenzierung = Nothing
			Try
				' Lizenzierungsmodul laden
				Dim errMsg As String = ""
				' Callers pass the password before the user, but LizenzierungLaden expects the
				' user first, so the two are swapped here.
				prefLizenzierung = LizenzierungLaden(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPasswort, errMsg)
				If Not String.IsNullOrEmpty(errMsg) Then
					If Not IsNothing(pParentWindow) Then
						System.Windows.Forms.MessageBox.Show(pParentWindow, errMsg, "Fehler beim Laden des Lizenz-Moduls", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
					Else
						System.Windows.Forms.MessageBox.Show(errMsg, "Fehler beim Laden des Lizenz-Moduls", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
					End If
					Exit Function
				End If
				' Lizenzprüfung durchführen
				Dim intRet As Integer = prefLizenzierung.ModulRegistrieren(pintModulNr)
				' A message is shown only when LastError is set. The icon follows the return code:
				' for example, 0 gives Information, -1 gives Error and 2 gives Warning.
				If Not String.IsNullOrEmpty(prefLizenzierung.LastError) Then
					Dim strMsg As String = prefLizenzierung.LastError
					Dim strMsgTitle As String = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
					Dim MsgIcon As System.Windows.Forms.MessageBoxIcon = If(intRet = 0, System.Windows.Forms.MessageBoxIcon.Information, If(intRet < 0, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxIcon.Warning))
					If Not IsNothing(pParentWindow) Then
						System.Windows.Forms.MessageBox.Show(pParentWindow, strMsg, strMsgTitle, System.Windows.Forms.MessageBoxButtons.OK, MsgIcon)
					Else
						System.Windows.Forms.MessageBox.Show(strMsg, strMsgTitle, System.Windows.Forms.MessageBoxButtons.OK, MsgIcon)
					End If
				End If
				' Success depends only on the return code, so a zero with a message still passes.
				' prefLizenzierung keeps the loaded object even when the check fails.
				If intRet <> 0 Then
					Exit Function
				End If
				LizenzPruefung = True
			Catch ex As Exception
				If Not IsNothing(pParentWindow) Then
					System.Windows.Forms.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
				Else
					System.Windows.Forms.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
				End If
			End Try
		End Function

		''' <summary>
		''' Lizenzprüfung durchführen
		''' </summary>
		Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
			LizenzPruefung = False
			Try
				Dim parent As Win32WindowWrapper = Nothing
				' The WPF window's native handle is wrapped so the WinForms overload can own its
				' message boxes. Without a window, parent stays Nothing.
				If Not IsNothing(pParentWindow) Then parent = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
				LizenzPruefung = LizenzPruefung(CType(parent, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)
			Catch ex As Exception
				' Only exceptions thrown in this overload, such as while reading the handle, reach
				' this WPF message box. The delegated call shows its own errors.
				If Not IsNothing(pParentWindow) Then
					System.Windows.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
				Else
					System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
				End If
			End Try
		End Function

	End Class
End Namespace
