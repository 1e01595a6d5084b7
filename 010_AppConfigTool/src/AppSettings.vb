Imports System.Configuration

''' <summary>
''' Shared values that Main reads once per process run, so only one command runs per call.
''' </summary>
Public Class AppSettings
	Public Shared Property Command As String		'Mögliche Werte: SetAppSetting, SetConnStringSetting, SetLoadFromRemoteSources
	Public Shared Property Key As String
	Public Shared Property Value As String
	Public Shared Property ExeFilePath As String	'die Datei-Pfad der *.exe. oder Leerstring, um eine automatische Erkennung zu erlauben

	'User Setting für Command = SetLoadFromRemoteSources
	Public Shared Property Enable As Boolean?

	'ConnectionStringSettings
	Public Shared Property Name As String
	Public Shared Property ConnectionString As String
	Public Shared Property ProviderName As String
End Class
