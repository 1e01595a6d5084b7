' Turns the command line into AppSettings. Each argument is split at its first "=" into a
' case-insensitive dictionary. Known names are copied into AppSettings, with absent ones set to ""
' (or Nothing for Enable). The function then checks the single parameter each command needs, shows
' a German error box and returns False when that parameter is empty.
Imports System.Windows

Partial Module Program
	''' <summary>Liest die Kommandozeilenparameter (Name=Wert) in AppSettings; False, wenn ein Pflichtparameter fehlt.</summary>
	Private Function GetAppSettings(ByVal parrCmdLineArgs() As String) As Boolean
		Dim strValue As String = ""

		Dim dic As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
		For intCount = 0 To parrCmdLineArgs.Length - 1
			Dim strKeyValue As String = parrCmdLineArgs(intCount)
			' Only the first "=" splits, so "ConnectionString=Server=a;Database=b" gives the value
			' "Server=a;Database=b"; an argument without "=" is stored with the value "", and a
			' repeated name keeps its last value.
			Dim intIndex As Integer = strKeyValue.IndexOf("=")
			dic(If(intIndex < 0, strKeyValue, strKeyValue.Substring(0, intIndex))) = If(intIndex < 0, "", strKeyValue.Substring(intIndex + 1))
		Next

		AppSettings.Command = If(dic.TryGetValue("Command", strValue), strValue, "")
		AppSettings.Key = If(dic.TryGetValue("Key", strValue), strValue, "")
		AppSettings.Value = If(dic.TryGetValue("Value", strValue), strValue, "")
		AppSettings.ExeFilePath = If(dic.TryGetValue("ExeFilePath", strValue), strValue, "")
		' Enable stays Nothing when the argument is absent, so "not given" differs from False; a
		' value CBool cannot read throws here.
		AppSettings.Enable = If(dic.TryGetValue("Enable", strValue), CBool(strValue), CType(Nothing, Boolean?))
		AppSettings.Name = If(dic.TryGetValue("Name", strValue), strValue, "")
		AppSettings.ConnectionString = If(dic.TryGetValue("ConnectionString", strValue), strValue, "")
		AppSettings.ProviderName = If(dic.TryGetValue("ProviderName", strValue), strValue, "")

		Dim strMissing As String = ""
		' The Command value selects which check runs, and an empty Key or Name counts as missing
		' just like an absent one.
		If AppSettings.Command = CMD_SET_APP_SETTING AndAlso String.IsNullOrEmpty(AppSettings.Key) Then strMissing = "Key"
		If AppSettings.Command = CMD_SET_CONN_STRING_SETTING AndAlso String.IsNullOrEmpty(AppSettings.Name) Then strMissing = "Name"
		If strMissing <> "" Then
			MessageBox.Show("Parameter '" & strMissing & "' fehlt.", "AppConfigTool - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
			Return False
		End If

		Return True
	End Function
End Module
