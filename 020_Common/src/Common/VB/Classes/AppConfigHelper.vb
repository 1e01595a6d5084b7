' Reads and writes the .NET configuration file that belongs to an executable, by default the
' process's entry assembly. Every public member finds the executable path the same way: an
' explicit path if one is given, otherwise GetExeFilePath. The appSettings and connection-string
' accessors then go through GetConfig and the ConfigurationManager API, while
' SetLoadFromRemoteSources edits the same "<exe>.config" file as raw XML. Most methods swallow
' exceptions and report failure only as Nothing or False; SetLoadFromRemoteSources alone returns
' an error text.
Imports System.Configuration
Imports System.IO
Imports System.Reflection

Namespace Common.VB.Classes

    Public Class AppConfigHelper

#Region " Configuration "

        ''' <summary>
        ''' Returns the full path of the entry assembly, or an empty string when there is none
        ''' (GetEntryAssembly yields Nothing, for example when the process was started from
        ''' unmanaged code) or when reading it throws.
        ''' </summary>
        Public Shared Function GetExeFilePath() As String
            Dim strExeFilePath As String = ""

            Try
                Dim assmExe As Assembly

                assmExe = Assembly.GetEntryAssembly
                If Not IsNothing(assmExe) Then strExeFilePath = assmExe.Location
            Catch ex As Exception
                ' ok 
            End Try

            Return strExeFilePath
        End Function

        ''' <summary>
        ''' Opens the configuration of the given executable and falls back to the entry assembly
        ''' when the argument is empty. OpenExeConfiguration reads "&lt;path&gt;.config". The result
        ''' is Nothing when no path is found or opening throws, so callers must check for Nothing.
        ''' </summary>
        Public Shared Function GetConfig(Optional pstrExeFilePath As String = "") As Configuration
            Dim config As Configuration = Nothing

            Try
                Dim strExePath As String

                strExePath = pstrExeFilePath
                If String.IsNullOrEmpty(strExePath) Then
                    strExePath = GetExeFilePath()
                End If
                If String.IsNullOrEmpty(strExePath) Then
                    Exit Function
                Else
                    config = ConfigurationManager.OpenExeConfiguration(strExePath)
                End If
            Catch ex As Exception
                ' ok 

            End Try

            Return config
        End Function

#End Region ' Configuration

#Region " AppSettings "

        ''' <summary>
        ''' Returns Nothing when the configuration cannot be opened, when the key is absent or when
        ''' any step throws, and callers cannot tell these cases apart.
        ''' </summary>
        Public Shared Function GetAppSetting(pstrKey As String, Optional pstrExeFilePath As String = "") As String
            Dim strValue As String = Nothing

            Try
                Dim cfg As Configuration
                Dim kvp As KeyValueConfigurationElement

                cfg = GetConfig(pstrExeFilePath)
                If IsNothing(cfg) Then Exit Function
                kvp = cfg.AppSettings.Settings.Item(pstrKey)
                If IsNothing(kvp) Then Exit Function
                strValue = kvp.Value
            Catch ex As Exception
                ' ok 

            End Try

            Return strValue
        End Function

        Public Shared Function SetAppSetting(pstrKey As String, pstrValue As String, Optional pstrExeFilePath As String = "") As Boolean
            ' A Boolean initialised with Nothing is False, so every early exit and every caught
            ' exception reports failure.
            Dim bolReturn As Boolean = Nothing

            Try
                Dim cfg As Configuration

                cfg = GetConfig(pstrExeFilePath)
                If IsNothing(cfg) Then Exit Function
                ' Removing first means the Add that follows creates a single fresh entry and so
                ' overwrites an existing key.
                cfg.AppSettings.Settings.Remove(pstrKey)
                cfg.AppSettings.Settings.Add(pstrKey, pstrValue)
                ' The value is written to disk right away; Modified saves only the settings that
                ' changed.
                cfg.Save(ConfigurationSaveMode.Modified)
                bolReturn = True
            Catch ex As Exception
                ' ok 

            End Try

            Return bolReturn
        End Function

#End Region ' AppSettings

#Region " Connection Strings "

        Public Shared Function GetConnStringSetting(pstrKey As String, Optional pstrExeFilePath As String = "") As ConnectionStringSettings
            Dim kvp As ConnectionStringSettings = Nothing

            Try
                Dim cfg As Configuration

                cfg = GetConfig(pstrExeFilePath)
                If IsNothing(cfg) Then Exit Function
                If IsNothing(cfg.ConnectionStrings) Then Exit Function
                kvp = cfg.ConnectionStrings.ConnectionStrings.Item(pstrKey)
            Catch ex As Exception
                ' ok 

            End Try

            Return kvp
        End Function

        Public Shared Function SetConnStringSetting(pstrName As String, pstrConnectionString As String, pstrProviderName As String, Optional pstrExeFilePath As String = "") As Boolean
            Dim bolReturn As Boolean = False

            Try
                ' Wraps the three parts in a ConnectionStringSettings and delegates to the
                ' overload below, so both share the same replace-and-save logic.
                bolReturn = SetConnStringSetting(New ConnectionStringSettings(pstrName, pstrConnectionString, pstrProviderName), pstrExeFilePath)
            Catch ex As Exception
                ' ok 

            End Try

            Return bolReturn
        End Function

        Public Shared Function SetConnStringSetting(pConnStringSetting As ConnectionStringSettings, Optional pstrExeFilePath As String = "") As Boolean
            Dim bolReturn As Boolean = False

            Try
                Dim cfg As Configuration

                ' There is no Nothing check on cfg here. A missing configuration makes the next
                ' line throw, and the Catch turns that into a False result.
                cfg = GetConfig(pstrExeFilePath)
                ' Removing by name before adding replaces an entry with the same name instead of
                ' adding a second one.
                cfg.ConnectionStrings.ConnectionStrings.Remove(pConnStringSetting.Name)
                cfg.ConnectionStrings.ConnectionStrings.Add(pConnStringSetting)
                cfg.Save(ConfigurationSaveMode.Modified)
                bolReturn = True
            Catch ex As Exception
                ' ok 

            End Try

            Return bolReturn
        End Function

#End Region ' Connection Strings

        ''' <summary>
        ''' Sets the enabled attribute of configuration/runtime/loadFromRemoteSources to true or
        ''' false and creates the file and any missing element. On failure it returns False and puts
        ''' a message in prefstrErrMsg, which is cleared on entry.
        ''' </summary>
        Public Shared Function SetLoadFromRemoteSources(pbolEnable As Boolean, ByRef prefstrErrMsg As String, Optional pstrExeFilePath As String = "") As Boolean
            Dim bolReturn As Boolean = False

            prefstrErrMsg = ""
            Try
                Dim strConfigFilePath As String

                strConfigFilePath = pstrExeFilePath
                If String.IsNullOrEmpty(strConfigFilePath) Then
                    strConfigFilePath = GetExeFilePath()
                End If
                If String.IsNullOrEmpty(strConfigFilePath) Then
                    prefstrErrMsg = "AppConfigHelper.SetLoadFromRemoteSources: Die Programm-Datei konnte nicht ermittelt werden."
                    Exit Function
                End If
                ' The file name is built as OpenExeConfiguration does, so "C:\App\Tool.exe"
                ' becomes "C:\App\Tool.exe.config".
                strConfigFilePath &= ".config"
                If Not System.IO.File.Exists(strConfigFilePath) Then
                    ' A missing file is first written as an empty configuration root, so the Load
                    ' below always finds the expected root element.
                    Dim xdoc As New System.Xml.Linq.XDocument(New System.Xml.Linq.XElement("configuration"))
                    xdoc.Save(strConfigFilePath)
                End If

                Dim xdocConfig As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(strConfigFilePath)
                Dim elmConfig As System.Xml.Linq.XElement = xdocConfig.Root
                Dim elmRuntime As System.Xml.Linq.XElement = elmConfig.Element("runtime")
                If IsNothing(elmRuntime) Then
                    elmRuntime = New System.Xml.Linq.XElement("runtime")
                    elmConfig.Add(elmRuntime)
                End If
                Dim elmLoadFromRemoteSources As System.Xml.Linq.XElement = elmRuntime.Element("loadFromRemoteSources")
                If IsNothing(elmLoadFromRemoteSources) Then
                    elmLoadFromRemoteSources = New System.Xml.Linq.XElement("loadFromRemoteSources")
                    elmRuntime.Add(elmLoadFromRemoteSources)
                End If
                Dim strValue As String = If(pbolEnable, "true", "false")
                Dim strValueTemp As String = If(IsNothing(elmLoadFromRemoteSources.Attribute("enabled")), "", elmLoadFromRemoteSources.Attribute("enabled").Value)
                ' The file is saved only when the value changes. A freshly created element has no
                ' attribute, so strValueTemp is "" and differs from both "true" and "false", which
                ' means new elements are always written. A second call with the same flag leaves
                ' the file untouched.
                If strValueTemp <> strValue Then
                    elmLoadFromRemoteSources.SetAttributeValue("enabled", strValue)
                    xdocConfig.Save(strConfigFilePath)
                End If
                bolReturn = True
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)

            End Try

            Return bolReturn
        End Function
    End Class

End Namespace
