' Command-line entry point: once GetAppSettings accepts the arguments into AppSettings' shared
' properties, Main dispatches Command to one AppConfigHelper write. The process exit code is 0
' only when that write reports success.
Imports System.Windows

Partial Module Program
	Private Const CMD_SET_APP_SETTING As String = "SetAppSetting"
	Private Const CMD_SET_CONN_STRING_SETTING As String = "SetConnStringSetting"
	Private Const CMD_SET_LOAD_FROM_REMOTE_SOURCES As String = "SetLoadFromRemoteSources"

	''' <summary>Das Einstiegsmodul der Applikation</summary>
	''' <returns>0 bei Erfolg/ != 0, falls Fehler auftrat</returns>
	Function Main() As Integer
		' Starts at -1, so an early exit, an unknown command or a failed write all give -1.
		Main = -1
		Try
			If GetAppSettings(Environment.GetCommandLineArgs) = False Then Exit Function

			Select Case AppSettings.Command
				Case CMD_SET_APP_SETTING
					If Common.Classes.AppConfigHelper.SetAppSetting(AppSettings.Key, AppSettings.Value, AppSettings.ExeFilePath) Then
						Main = 0
					End If
				Case CMD_SET_CONN_STRING_SETTING
					If Common.Classes.AppConfigHelper.SetConnStringSetting(AppSettings.Name, AppSettings.ConnectionString, AppSettings.ProviderName, AppSettings.ExeFilePath) Then
						Main = 0
					End If
				Case CMD_SET_LOAD_FROM_REMOTE_SOURCES
					Dim strErrMsg As String
					strErrMsg = ""
					' Enable.Value throws when no value was set; the Catch below then shows the
					' error and -1 remains.
					If Common.Classes.AppConfigHelper.SetLoadFromRemoteSources(AppSettings.Enable.Value, strErrMsg, AppSettings.ExeFilePath) Then
						Main = 0
					End If
				Case Else
					' An unrecognised command is shown to the user, and the exit code stays -1.
					MessageBox.Show("Der Befehl '" & AppSettings.Command & "' wurde nicht implementiert.", "AppConfigTool - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
			End Select
		Catch ex As Exception
			MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "AppConfigTool - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Function
End Module
