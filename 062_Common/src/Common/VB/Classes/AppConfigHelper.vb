' Reads and writes appSettings and connection strings in an executable's configuration file
' through System.Configuration, and edits runtime/loadFromRemoteSources directly as XML.
' GetExeFilePath supplies the default path (the entry assembly). GetConfig opens the configuration
' from that path, and the appSettings and connection-string methods all work through GetConfig.
' Every method catches its exceptions and reports failure as Nothing or False; only
' SetLoadFromRemoteSources also returns an error text. Setters write to disk at once.
Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Common.VB.Classes
    ''' <summary>
    ''' Base-Helper-Klasse für das Lesen und Schreiben der AppSettings aus der App-Konfigurationsdatei
    ''' </summary>
    Public Class AppConfigHelper

        ''' <summary>
        ''' Returns the entry assembly's location, or an empty string when there is no entry
        ''' assembly or reading the location throws. Callers treat an empty string as "no executable
        ''' known".
        ''' </summary>
        Public Shared Function GetExeFilePath() As String
            Dim strExeFilePath As String = ""
            Try
                Dim exeAssembly As Assembly = Assembly.GetEntryAssembly 'nicht anwendbar, z.B. bei der Installation mit Komponente3D.dll
                If IsNothing(exeAssembly) = False Then
                    strExeFilePath = exeAssembly.Location 'Fehler, wenn der EntryAssembly in der GAC liegt.
                End If
            Catch ex As Exception
            End Try
            Return strExeFilePath
        End Function

        ''' <summary>
        ''' Das Konfigurations-Objekt ermitteln.
        ''' </summary>
        Public Shared Function GetConfig(Optional ByVal pstrExeFilePath As String = "") As System.Configuration.Configuration
            ' A non-empty pstrExeFilePath overrides the entry assembly. The result is Nothing when
            ' no path is known or opening throws.
            Dim objConfig As System.Configuration.Configuration = Nothing
            Try
                Dim strExeFilePath As String = pstrExeFilePath
                If String.IsNullOrEmpty(strExeFilePath) Then
                    strExeFilePath = GetExeFilePath()
                End If
                ' Exit Function returns the function's implicit result, which is Nothing here, the
                ' same value objConfig would have.
                If String.IsNullOrEmpty(strExeFilePath) Then Exit Function 'z.B. bei der Installation mit Komponente3D.dll
                ' OpenExeConfiguration with an executable path works on the file "<path>.config"
                ' beside it.
                objConfig = ConfigurationManager.OpenExeConfiguration(strExeFilePath)
            Catch ex As Exception
            End Try
            Return objConfig
        End Function

        ''' <summary>
        ''' Returns the value for the key, or Nothing when the configuration can't be opened, the
        ''' key is absent, or anything throws.
        ''' </summary>
        Public Shared Function GetAppSetting(ByVal pstrKey As String, Optional ByVal pstrExeFilePath As String = "") As String
            Dim strSettingValue As String = Nothing
            Try
                Dim objConfig As System.Configuration.Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(objConfig) Then Exit Function
                ' The collection indexer yields Nothing for a missing key instead of throwing,
                ' which the next check relies on.
                Dim setting As KeyValueConfigurationElement = objConfig.AppSettings.Settings(pstrKey)
                If IsNothing(setting) Then Exit Function
                strSettingValue = setting.Value
            Catch ex As Exception
            End Try
            Return strSettingValue
        End Function

        ''' <summary>
        ''' Replaces or creates one appSettings entry and saves at once. It returns True only after
        ''' Save has succeeded; an early Exit Function returns the Boolean default, False.
        ''' </summary>
        Public Shared Function SetAppSetting(ByVal pstrKey As String, ByVal pstrValue As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
            Dim bolSuccess As Boolean = False
            Try
                Dim objConfig As System.Configuration.Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(objConfig) Then Exit Function
                'Der Eintrag wird an die immer vorhandene Read-Only-Init-Config angehängt,
                'daher muss der Eintrag zuerst immer aus der Read-Only-Init-Config entfernt werden:
                objConfig.AppSettings.Settings.Remove(pstrKey)
                objConfig.AppSettings.Settings.Add(pstrKey, pstrValue)
                objConfig.Save(ConfigurationSaveMode.Modified)
                bolSuccess = True
            Catch ex As Exception
            End Try
            Return bolSuccess
        End Function

        ''' <summary>
        ''' Returns the named connection string entry, or Nothing when the configuration or the
        ''' entry is missing or anything throws.
        ''' </summary>
        Public Shared Function GetConnStringSetting(ByVal pstrKey As String, Optional ByVal pstrExeFilePath As String = "") As ConnectionStringSettings
            Dim connStringSettings As ConnectionStringSettings = Nothing
            Try
                Dim objConfig As System.Configuration.Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(objConfig) Then Exit Function
                If IsNothing(objConfig.ConnectionStrings) Then Exit Function
                connStringSettings = objConfig.ConnectionStrings.ConnectionStrings(pstrKey)
            Catch ex As Exception
            End Try
            Return connStringSettings
        End Function

        ''' <summary>
        ''' Builds the settings object from its three parts and delegates to the overload below.
        ''' </summary>
        Public Shared Function SetConnStringSetting(ByVal pstrName As String, ByVal pstrConnectionString As String, ByVal pstrProviderName As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
            Dim bolSuccess As Boolean = False
            Try
                Dim connStringSetting As New ConnectionStringSettings(pstrName, pstrConnectionString, pstrProviderName)
                bolSuccess = SetConnStringSetting(connStringSetting, pstrExeFilePath)
            Catch ex As Exception
            End Try
            Return bolSuccess
        End Function
        Public Shared Function SetConnStringSetting(ByVal pConnStringSetting As ConnectionStringSettings, Optional ByVal pstrExeFilePath As String = "") As Boolean
            Dim bolSuccess As Boolean = False
            Try
                ' There is no Nothing check here: if GetConfig returns Nothing, the next line
                ' throws and the Catch turns that into False.
                Dim objConfig As System.Configuration.Configuration = GetConfig(pstrExeFilePath)
                ' Removing first makes Add act as a replace for an entry with the same name.
                objConfig.ConnectionStrings.ConnectionStrings.Remove(pConnStringSetting.Name)
                objConfig.ConnectionStrings.ConnectionStrings.Add(pConnStringSetting)
                objConfig.Save(ConfigurationSaveMode.Modified)
                bolSuccess = True
            Catch ex As Exception
            End Try
            Return bolSuccess
        End Function

        ''' <summary>
        ''' runtime:loadFromRemoteSources > enabled = "true" muss in der Konfigurationsdatei der Anwendung vorhanden sein,
        ''' damit aus der Programmdatei (aus dem Netzlaufwerk) geladen werden darf.
        ''' </summary>
        Public Shared Function SetLoadFromRemoteSources(ByVal pbolEnable As Boolean, ByRef prefstrErrMsg As String, Optional ByVal pstrExeFilePath As String = "") As Boolean
            ' Works on the .config file as plain XML rather than through GetConfig. It returns
            ' True when the file holds the requested value afterwards, with prefstrErrMsg left
            ' empty.
            Dim bolSuccess As Boolean = False
            prefstrErrMsg = ""
            Try

                Dim strExeFilePath As String = pstrExeFilePath
                If String.IsNullOrEmpty(strExeFilePath) Then
                    strExeFilePath = GetExeFilePath()
                End If
                If String.IsNullOrEmpty(strExeFilePath) Then
                    prefstrErrMsg = "AppConfigHelper.SetLoadFromRemoteSources: Die Programm-Datei konnte nicht ermittelt werden."
                    Exit Function
                End If

                ' Uses the same file OpenExeConfiguration would use; for example, C:\App\Tool.exe
                ' becomes C:\App\Tool.exe.config.
                Dim strConfigPath As String = strExeFilePath & ".config"

                ' A missing file is first created with just a configuration root, so the Load
                ' below always finds a document to extend.
                If File.Exists(strConfigPath) = False Then
                    Dim doc As New XDocument(New XElement("configuration"))
                    doc.Save(strConfigPath)
                End If

                Dim xDoc As XDocument = XDocument.Load(strConfigPath)
                Dim xConfiguration As XElement = xDoc.Root

                ' Existing runtime and loadFromRemoteSources elements are reused and created only
                ' when absent, so their other content is kept.
                Dim xRuntime As XElement = xConfiguration.Element("runtime")
                If IsNothing(xRuntime) Then
                    xRuntime = New XElement("runtime")
                    xConfiguration.Add(xRuntime)
                End If

                Dim xLoadfromremotesources As XElement = xRuntime.Element("loadFromRemoteSources")
                If IsNothing(xLoadfromremotesources) Then
                    xLoadfromremotesources = New XElement("loadFromRemoteSources")
                    xRuntime.Add(xLoadfromremotesources)
                End If

                Dim strNewValue As String = If(pbolEnable, "true", "false")
                Dim strOldValue As String = If(IsNothing(xLoadfromremotesources.Attribute("enabled")) = False, xLoadfromremotesources.Attribute("enabled").Value, "")
                ' The file is rewritten only when the value changes. Enabling when enabled="true"
                ' is already present saves nothing, while a missing attribute (old value empty)
                ' always triggers a save.
                If strOldValue <> strNewValue Then
                    xLoadfromremotesources.SetAttributeValue("enabled", strNewValue)
                    xDoc.Save(strConfigPath)
                End If

                bolSuccess = True

            Catch ex As Exception
                ' Any IO or XML failure ends here with False and the message text from
                ' ErrorHelper.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return bolSuccess
        End Function
    End Class

End Namespace
