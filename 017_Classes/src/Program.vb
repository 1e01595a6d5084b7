' Reads command-line arguments of the form key=value into the shared AppSettings singleton, checks
' them, and then imports a file into a database. Main calls GetAppSettings first and continues
' only when it returns True. For an import it passes the DataAccess object, the alias
' "ProjekTempDB", the project number and the variant number to OeNormImpExp.ImportToDB. Every
' error is shown in a message box, and Main's return value is the process exit code. JET
' connections are released in a Finally block on every path.
Imports System.Windows
Imports Common.Classes

Public Class Program

	''' <summary>
	''' Liest die übergebenen Kommandozeilenparameter.
	''' </summary>
	''' <returns>True, wenn erfolgreich</returns>
	Private Shared Function GetAppSettings(pCmdLineArgs As String()) As Boolean
		' Stays False until every check has passed, so each early Return and the Catch block
		' report failure.
		Dim ret As Boolean = False
		Try
			Dim i As Integer
			Dim iVarintenNr As Integer = 0
			'Kommandozeilenparameter in dict eintragen.
			Dim dict As New System.Collections.Generic.Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
			For i = 0 To pCmdLineArgs.Length - 1
				Dim arg As String = pCmdLineArgs(i)
				Dim eqPos As Integer = arg.IndexOf("=")
				Dim key As String = If(eqPos < 0, arg, arg.Substring(0, eqPos))
				Dim val As String = If(eqPos < 0, "", arg.Substring(eqPos + 1))
				dict.Add(key, val)
			Next

			Classes.AppSettings.Instance.Aktion = Classes.AppSettings.EnumAktion.Unbekannt
			' This single variable receives every lookup below, not only the action.
			Dim strAktion As String = ""
			If Not dict.TryGetValue("Aktion", strAktion) Then
				System.Windows.MessageBox.Show("Parameter 'Aktion' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
				Return ret
			End If
			' ToUpper makes the comparison case-insensitive, so "import" selects Import. Any other
			' value leaves the action as Unbekannt, which is rejected below.
			If String.Equals(strAktion.ToUpper(), "IMPORT") Then
				Classes.AppSettings.Instance.Aktion = Classes.AppSettings.EnumAktion.Import
			End If
			If String.Equals(strAktion.ToUpper(), "EXPORT") Then
				Classes.AppSettings.Instance.Aktion = Classes.AppSettings.EnumAktion.Export
			End If
			If Classes.AppSettings.Instance.Aktion = Classes.AppSettings.EnumAktion.Unbekannt Then
				System.Windows.MessageBox.Show("Unzulässiger Wert für Parameter 'Aktion': '" & strAktion & "'.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
				Return ret
			End If

			Classes.AppSettings.Instance.PrjNr = ""
			If dict.TryGetValue("PrjNr", strAktion) Then
				Classes.AppSettings.Instance.PrjNr = strAktion
			End If
			If String.IsNullOrEmpty(Classes.AppSettings.Instance.PrjNr) Then
				System.Windows.MessageBox.Show("Parameter 'PrjNr' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
				Return ret
			End If

			Classes.AppSettings.Instance.LVDatei = ""
			If dict.TryGetValue("LVDatei", strAktion) Then
				Classes.AppSettings.Instance.LVDatei = strAktion
			End If

			' -1 marks "not set". A missing value or one that does not parse stays negative and
			' fails the check, while "VariantenNr=0" is accepted.
			Classes.AppSettings.Instance.VariantenNr = -1
			If dict.TryGetValue("VariantenNr", strAktion) Then
				If Integer.TryParse(strAktion, iVarintenNr) Then
					Classes.AppSettings.Instance.VariantenNr = iVarintenNr
				End If
			End If
			If Classes.AppSettings.Instance.VariantenNr < 0 Then
				System.Windows.MessageBox.Show("Parameter 'VariantenNr' fehlt oder falsches Format. (Bsp. für gültiges Format: VariantenNr=""0"")", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
				Return ret
			End If

			Classes.AppSettings.Instance.DataAccess = New DataAccess()
			With Classes.AppSettings.Instance.DataAccess
				' 0 marks "not set", and only positive numbers pass, so "FirmenNr=0" is rejected
				' just like a missing key.
				.FirmenNr = 0
				If dict.TryGetValue("FirmenNr", strAktion) Then
					If Integer.TryParse(strAktion, iVarintenNr) Then
						.FirmenNr = iVarintenNr
					End If
				End If
				If .FirmenNr <= 0 Then
					System.Windows.MessageBox.Show("Parameter 'FirmenNr' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
					Return ret
				End If

				.DBType = DataAccess.DBTyp.Undefined
				If dict.TryGetValue("DBType", strAktion) Then
					' Only "sql" and "jet" are recognised, in any letter case. Any other text
					' leaves the type Undefined and fails the check below.
					Select Case strAktion.ToLower()
						Case "sql"
							.DBType = DataAccess.DBTyp.SQL
						Case "jet"
							.DBType = DataAccess.DBTyp.JET
					End Select
				End If
				If .DBType = DataAccess.DBTyp.Undefined Then
					System.Windows.MessageBox.Show("Parameter 'DBType' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
					Return ret
				ElseIf .DBType = DataAccess.DBTyp.JET Then
					.DatabasePath = ""
					If dict.TryGetValue("VelvelorDataDir", strAktion) Then
						.DatabasePath = strAktion
					End If
					If String.IsNullOrEmpty(.DatabasePath) Then
						System.Windows.MessageBox.Show("Parameter 'VelvelorDataDir' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
						Return ret
					End If
					'Pfad der Projektdatenbank ok
					If dict.TryGetValue("ProjektDB", strAktion) Then
						' The project database is registered under the alias "ProjekTempDB", the
						' same name Main passes to ImportToDB.
						.InsertJETDBPath("ProjekTempDB", strAktion)
					End If
					' When ProjektDB is absent, TryGetValue sets strAktion to Nothing, so the
					' check also catches a missing key, not just an empty value.
					If String.IsNullOrEmpty(strAktion) Then
						System.Windows.MessageBox.Show("Parameter 'ProjektDB' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
						Return ret
					End If
				ElseIf .DBType = DataAccess.DBTyp.SQL Then
					.Server = ""
					If dict.TryGetValue("SQLServer", strAktion) Then
						.Server = strAktion
					End If
					If String.IsNullOrEmpty(.Server) Then
						System.Windows.MessageBox.Show("Parameter 'SQLServer' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
						Return ret
					End If

					.User = ""
					If dict.TryGetValue("SQLUser", strAktion) Then
						.User = strAktion
					End If
					If String.IsNullOrEmpty(.User) Then
						System.Windows.MessageBox.Show("Parameter 'SQLUser' fehlt.", "OeNormXML - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
						Return ret
					End If

					' The password is optional and may stay empty, unlike server and user.
					.Password = ""
					If dict.TryGetValue("SQLPassword", strAktion) Then
						.Password = strAktion
					End If
				End If
			End With
			ret = True
		Catch ex As Exception
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "OeNormXML - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
		Return ret
	End Function

	''' <summary>
	''' The single-threaded apartment is needed because Main shows WPF message boxes and a file
	''' dialog.
	''' </summary>
	<STAThread()>
	Public Shared Function Main(ByVal args() As String) As Integer
		' Exit codes: -1 for invalid arguments, a failed import or an exception, 1 when the file
		' dialog is cancelled, and 0 for a successful import. Export leaves the value at -1.
		Dim ret As Integer = -1
		Try
			If Not Program.GetAppSettings(args) Then
				' Exit Try skips the rest of the block but still runs the Finally cleanup.
				Exit Try
			End If

			If Classes.AppSettings.Instance.Aktion = Classes.AppSettings.EnumAktion.Import Then
				Dim dlgOK As Boolean
				Dim fileSource As String = Classes.AppSettings.Instance.LVDatei
				' With no LVDatei argument, the user picks the file. Only the first selected name
				' is used.
				If String.IsNullOrEmpty(fileSource) Then
					Const filter As String = "LV-Dateien|*.onlv;*.dat|Alle Dateien|*.*"
					Dim FNs As String()
					FNs = PathHelper.OpenFileBrowser(CType(Nothing, Window), "", "LV-Datei öffnen", filter, False)
					If FNs.Count() <= 0 Then
						ret = 1
						Exit Try
					End If
					fileSource = FNs(0)
				End If
				Dim strErrmsg As String = ""
				dlgOK = OeNormImpExp.ImportToDB(Classes.AppSettings.Instance.DataAccess, "ProjekTempDB", fileSource, Classes.AppSettings.Instance.PrjNr, Classes.AppSettings.Instance.VariantenNr, strErrmsg)
				' Any message from the import is shown even when the import succeeded.
				If Not String.IsNullOrEmpty(strErrmsg) Then
					System.Windows.MessageBox.Show(strErrmsg, "OeNormXML - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
				End If
				If Not dlgOK Then
					ret = -1
					Exit Try
				End If
				ret = 0
			Else
				'Exportaktion IGNORIEREN!!! -> Nicht notwendig!!!
			End If

		Catch ex As Exception
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "OeNormXML - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			Try
				' DataAccess is Nothing if argument parsing stopped before it was created. Errors
				' while closing are ignored so that cleanup never replaces the exit code.
				If Not IsNothing(Classes.AppSettings.Instance.DataAccess) Then
					Classes.AppSettings.Instance.DataAccess.DisposeAllJETDBConnections()
				End If
			Catch ex As Exception
				'egal (Access-DB-Verbindung kann noch offen sein!!!)
			End Try
		End Try
		Return ret
	End Function

End Class
