' Reads and writes the configuration file of a .NET program, either one given by path or, when the
' path is empty, the running program itself. GetConfig resolves that path and opens the file
' through ConfigurationManager, and the app-setting and connection-string methods build on it.
' Those methods swallow every exception and report failure only as Nothing or False. Both setters
' replace an entry by removing it and adding it again, then save only what changed.
' SetLoadFromRemoteSources edits the "<exe>.config" XML directly instead, creating the file and
' the elements it needs, and returns any error text through its ByRef argument.
Imports System.IO
Imports System.Configuration
Imports System.Xml.Linq
Imports System.Security.Permissions
Imports System.Reflection

Namespace Common.Classes
	Public Class AppConfigHelper

		''' <summary>
		''' Turns the entry assembly's CodeBase URI into a local or network share path through its
		''' LocalPath. Any exception gives "", which callers treat as "no
		''' program file".
		''' </summary>
		Public Shared Function GetExeFilePath() As String
			Dim strExeFilePath As String = ""
			Try
				strExeFilePath = New Uri(System.Reflection.Assembly.GetEntryAssembly().CodeBase()).LocalPath
			Catch ex As Exception
			End Try

			Return strExeFilePath
		End Function

		''' <summary>
		''' Returns Nothing when no program path can be found or opening fails; an empty argument
		''' falls back to GetExeFilePath, so passing "" targets the entry assembly's own config.
		''' </summary>
		Public Shared Function GetConfig(Optional ByVal pstrExeFilePath As String = "") As Configuration
			Dim configFile As Configuration
			configFile = Nothing
			Try
				Dim strExeFilePath As String
				strExeFilePath = pstrExeFilePath
				If String.IsNullOrEmpty(strExeFilePath) Then
					strExeFilePath = GetExeFilePath()
				End If
				If String.IsNullOrEmpty(strExeFilePath) Then
					Exit Function
				End If

				' OpenExeConfiguration takes the path of the program file itself, not of its
				' ".config" file.
				configFile = ConfigurationManager.OpenExeConfiguration(strExeFilePath)

			Catch ex As Exception
			End Try

			Return configFile
		End Function

		''' <summary>
		''' Returns Nothing both when the config cannot be opened and when the key is absent, so
		''' callers cannot tell these cases apart.
		''' </summary>
		Public Shared Function GetAppSetting(ByVal pstrKey As String, Optional ByVal pstrExeFilePath As String = "") As String
			GetAppSetting = Nothing
			Try
				Dim configFile As Configuration
				configFile = GetConfig(pstrExeFilePath)
				If IsNothing(configFile) Then Exit Function

				Dim section As KeyValueConfigurationElement
				section = configFile.AppSettings.Settings(pstrKey)
				If IsNothing(section) Then Exit Function
				'=============================================================
				GetAppSetting = section.Value
			Catch ex As Exception
			End Try
		End Function

		Public Shared Function SetAppSetting(ByVal pstrKey As String, ByVal pstrValue As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
			SetAppSetting = False
			Try
				Dim configFile As Configuration
				configFile = GetConfig(pstrExeFilePath)
				If IsNothing(configFile) Then Exit Function

				' Removing first means the key holds only pstrValue afterwards, whether or not it
				' existed before.
				configFile.AppSettings.Settings.Remove(pstrKey)
				configFile.AppSettings.Settings.Add(pstrKey, pstrValue)
				' Modified mode writes back only the settings that were changed.
				configFile.Save(ConfigurationSaveMode.Modified)
				SetAppSetting = True
			Catch ex As Exception
			End Try
		End Function

		Public Shared Function GetConnStringSetting(ByVal pstrKey As String, Optional ByVal pstrExeFilePath As String = "") As ConnectionStringSettings
			GetConnStringSetting = Nothing
			Try
				Dim configFile As Configuration
				configFile = GetConfig(pstrExeFilePath)
				If IsNothing(configFile) Then Exit Function
				If IsNothing(configFile.ConnectionStrings) Then Exit Function

				'wenn nicht gefunden, wird hier NULL zurückgegeben
				GetConnStringSetting = configFile.ConnectionStrings.ConnectionStrings(pstrKey)
			Catch ex As Exception
			End Try
		End Function

		''' <summary>
		''' Wraps the three values in a ConnectionStringSettings and delegates; an exception from
		''' the constructor also yields False.
		''' </summary>
		Public Shared Function SetConnStringSetting(ByVal pstrName As String, ByVal pstrConnectionString As String, ByVal pstrProviderName As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
			SetConnStringSetting = False
			Try
				Dim pConnStringSetting As New ConnectionStringSettings(pstrName, pstrConnectionString, pstrProviderName)
				SetConnStringSetting = SetConnStringSetting(pConnStringSetting, pstrExeFilePath)
			Catch ex As Exception
			End Try
		End Function

		Public Shared Function SetConnStringSetting(ByVal pConnStringSetting As ConnectionStringSettings, Optional ByVal pstrExeFilePath As String = "") As Boolean
			SetConnStringSetting = False
			Try
				Dim configFile As Configuration
				' A Nothing result is not checked here; it raises on the next line, is caught
				' below, and the method returns False.
				configFile = GetConfig(pstrExeFilePath)

				configFile.ConnectionStrings.ConnectionStrings.Remove(pConnStringSetting.Name)
				configFile.ConnectionStrings.ConnectionStrings.Add(pConnStringSetting)
				configFile.Save(ConfigurationSaveMode.Modified)
				'=============================================================
				SetConnStringSetting = True
			Catch ex As Exception
			End Try
		End Function

		'Der folgende Abschnitt fügt der Config-Datei die explizite Unterstützung des neuen .NET LoadFrom-Verhaltens hinzu
		'Siehe auch: http://msdn.microsoft.com/de-de/library/9g682tzc.aspx
		''<configuration>
		''  <runtime>
		''    <loadFromRemoteSources enabled="true|false" />
		''  </runtime>
		''</configuration>
		Public Shared Function SetLoadFromRemoteSources(ByVal pbolEnable As Boolean, ByRef prefstrErrMsg As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
			'https://msdn.microsoft.com/de-de/library/9g682tzc.aspx
			'https://stackoverflow.com/questions/8803046/programmatically-change-enabled-attribute-of-loadfromremotesources-in-loader-tag
			SetLoadFromRemoteSources = False
			' Cleared first so that callers see "" whenever the call succeeds.
			prefstrErrMsg = ""
			Try
				Dim strExeFilePath As String
				strExeFilePath = pstrExeFilePath
				If String.IsNullOrEmpty(strExeFilePath) Then
					strExeFilePath = GetExeFilePath()
				End If
				If String.IsNullOrEmpty(strExeFilePath) Then
					prefstrErrMsg = "AppConfigHelper.SetLoadFromRemoteSources: Die Programm-Datei konnte nicht ermittelt werden."
					Exit Function
				End If

				' The file name is the program path plus ".config", e.g. C:\App\Tool.exe gives
				' C:\App\Tool.exe.config.
				Dim configFilePath As String = strExeFilePath & ".config"
				If Not File.Exists(configFilePath) Then
					' A missing file is created holding only an empty configuration root, so the
					' Load below succeeds and the later steps can fill it.
					Dim doc As New XDocument(New XElement("configuration"))
					doc.Save(configFilePath)
				End If

				Dim doc1 As XDocument
				doc1 = XDocument.Load(configFilePath)

				'The Root element is the containing element for all other elements.
				Dim root As XElement
				root = doc1.Root

				Dim runtime As XElement
				' Only the first matching child is used; missing runtime or loadFromRemoteSources
				' elements are appended under their parent.
				runtime = root.Element("runtime")
				If IsNothing(runtime) Then
					runtime = New XElement("runtime")
					root.Add(runtime)
				End If

				Dim loadFromRemoteSources As XElement
				loadFromRemoteSources = runtime.Element("loadFromRemoteSources")
				If IsNothing(loadFromRemoteSources) Then
					loadFromRemoteSources = New XElement("loadFromRemoteSources")
					runtime.Add(loadFromRemoteSources)
				End If

				Dim strNewValue As String
				strNewValue = If(pbolEnable, "true", "false")

				Dim strValue As String
				' A missing attribute counts as "", which differs from both "true" and "false", so
				' it is always written.
				strValue = If(Not IsNothing(loadFromRemoteSources.Attribute("enabled")), _
					loadFromRemoteSources.Attribute("enabled").Value, "")
				' The comparison is case-sensitive: "True" is rewritten as "true", while an equal
				' value leaves the file untouched and still returns True.
				If strValue <> strNewValue Then
					loadFromRemoteSources.SetAttributeValue("enabled", strNewValue)
					doc1.Save(configFilePath)
				End If
				'=============================================================
				SetLoadFromRemoteSources = True
			Catch ex As Exception
				' With True, the message keeps only the last 15 stack lines, prefixed with
				' "[...]".
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try
		End Function

	End Class
End Namespace
