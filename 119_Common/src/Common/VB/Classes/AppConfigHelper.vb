Imports System.Configuration
Imports System.Xml.Linq

Namespace Common.VB.Classes

    Public Class AppConfigHelper

        ''' <summary>
        ''' Gibt das Config-Objekt zurück.
        ''' </summary>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <remarks></remarks>
        Public Shared Function GetConfig(Optional pstrExeFilePath As String = "") As Configuration
            ' Every failure, whether the path cannot be found or the config cannot be opened, ends
            ' up as Nothing. Callers must check the result instead of catching exceptions.
            Dim lobjXMLDoc As Configuration = Nothing
            Try
                '++++++++++++++++++++++++++++++++++++++++++++++++++
                ' Die Methode OpenMappedConfigurationFile schliesst die Datei nicht korrekt, weshalb diese (seit .NET 3.0) nirgendwo empfohlen wird.
                ' Workaround: Methode ConfigurationManager.OpenExeConfiguration verwenden.
                '++++++++++++++++++++++++++++++++++++++++++++++++++
                Dim lstrValFilePath As String = pstrExeFilePath
                ' An empty or Nothing path falls back to the entry assembly. If that also yields
                ' no path, the method returns Nothing without opening anything.
                If String.IsNullOrEmpty(lstrValFilePath) Then lstrValFilePath = AppConfigHelper.GetExeFilePath()
                If String.IsNullOrEmpty(lstrValFilePath) Then Exit Try
                ' OpenExeConfiguration takes the path of the executable, not of the .config file.
                ' It works on the file named after the executable with ".config" appended.
                lobjXMLDoc = ConfigurationManager.OpenExeConfiguration(lstrValFilePath)
            Catch ex As Exception
            End Try

            Return lobjXMLDoc
        End Function

        ''' <summary>
        ''' Gibt den Pfad der aktuellen EXE-Datei zurück.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetExeFilePath() As String
            ' Returns "" rather than Nothing when no path can be found, so callers can test with
            ' String.IsNullOrEmpty.
            Dim lstrPath As String = ""
            Dim lobjAssembly As Reflection.Assembly = Nothing
            Try
                '++++++++++++++++++++++++
                ' Ermitteln der verwendeten Config-Datei:
                '++++++++++++++++++++++++
                lobjAssembly = Reflection.Assembly.GetEntryAssembly()  'Mit dieser Funktion wird versucht, die Exe-Date zu ermitteln, wo die Anwendung gestartet wurde.
                ' GetEntryAssembly can return Nothing, for example when the code runs without a
                ' managed entry point. In that case the path stays "".
                If Not IsNothing(lobjAssembly) Then
                    lstrPath = lobjAssembly.Location
                End If

            Catch ex As Exception
            End Try
            Return lstrPath
        End Function


        ''' <summary>
        ''' Liefert den Wert des Konfigurationsfiles zurück.
        ''' </summary>
        ''' <param name="pstrKey">Der Key mit dem der Wert über den indexierten Property zu finden ist.</param>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <remarks></remarks>
        Public Shared Function GetAppSetting(pstrKey As String, Optional pstrExeFilePath As String = "") As String
            ' Returns Nothing both when the config cannot be opened and when the key does not
            ' exist. The two cases cannot be told apart.
            Dim lstrValue As String = Nothing
            Try
                Dim lobjXMLDoc As Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(lobjXMLDoc) Then Exit Try
                Dim lobjKeyValueConfigElement As KeyValueConfigurationElement = lobjXMLDoc.AppSettings.Settings.Item(pstrKey)
                If IsNothing(lobjKeyValueConfigElement) Then Exit Try
                lstrValue = lobjKeyValueConfigElement.Value
            Catch ex As Exception
            End Try
            Return lstrValue
        End Function


        ''' <summary>
        ''' Fügt einen Eintrag in die Collection AppSettings ein bzw. überschreibt diesen.
        ''' </summary>
        ''' <param name="pstrKey">Der Key, unter welchem der Wert abgelegt wird.</param>
        ''' <param name="pstrValue">Der Wert, welcher gespeichert werden soll.</param>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <returns>True, wenn der Eintrag gespeichert werden konnte.</returns>
        ''' <remarks></remarks>
        Public Shared Function SetAppSetting(pstrKey As String, pstrValue As String, Optional pstrExeFilePath As String = "") As Boolean
            Dim lbolSuccess As Boolean = False
            Try
                Dim lobjConfig As Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(lobjConfig) Then Exit Try
                ' Remove is called first so the following Add writes a single entry for the key
                ' with the new value. Removing a key that does not exist is harmless.
                lobjConfig.AppSettings.Settings.Remove(pstrKey)
                lobjConfig.AppSettings.Settings.Add(pstrKey, pstrValue)
                ' Modified writes back only the changed settings. If saving fails, the exception
                ' is swallowed and False is returned.
                lobjConfig.Save(ConfigurationSaveMode.Modified)
                lbolSuccess = True
            Catch ex As Exception
            End Try
            Return lbolSuccess
        End Function


        ''' <summary>
        ''' Lesen eines Eintrages aus der Collection ConnectionStrings.
        ''' </summary>
        ''' <param name="pstrKey">Der Schlüssel, mit dem der Eintrag gesucht wird.</param>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <returns>Wenn der Eintrag gefunden wurde, wird ein Objekt des Typs System.Configuration.ConnectionStringSettings zurückgegeben, welches als Eigenschaften Name, ConnectionString, ProviderName, ElementInformation.LineNumber besitzt.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetConnStringSetting(pstrKey As String, Optional pstrExeFilePath As String = "") As ConnectionStringSettings
            Dim lobjValue As ConnectionStringSettings = Nothing
            Try
                Dim lobjXMLDoc As Configuration = GetConfig(pstrExeFilePath)
                If IsNothing(lobjXMLDoc) Then Exit Try
                ' Returns Nothing if the config, the section or the named entry is missing.
                If IsNothing(lobjXMLDoc.ConnectionStrings) Then Exit Try
                lobjValue = lobjXMLDoc.ConnectionStrings.ConnectionStrings.Item(pstrKey)
            Catch ex As Exception
            End Try
            Return lobjValue
        End Function


        ''' <summary>
        ''' Fügt einen Eintrag in die Collection 'ConnectionStrings' ein bzw. überschreibt diesen.
        ''' </summary>
        ''' <param name="pstrName">Der Name, unter welchem der Eintrag abgelegt ist.</param>
        ''' <param name="pstrConnectionString">Der Connection-String, also der eigentliche Wert.</param>
        ''' <param name="pstrProviderName">Der Name des Providers.</param>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <returns>True, wenn der Eintrag gespeichert werden konnte.</returns>
        ''' <remarks></remarks>
        Public Shared Function SetConnStringSetting(pstrName As String, pstrConnectionString As String, pstrProviderName As String, Optional pstrExeFilePath As String = "") As Boolean
            Dim lbolSuccess As Boolean = False
            Try
                ' Any exception from building the settings object, or from the called overload,
                ' results in False.
                lbolSuccess = SetConnStringSetting(New ConnectionStringSettings(pstrName, pstrConnectionString, pstrProviderName), pstrExeFilePath)
            Catch ex As Exception
            End Try
            Return lbolSuccess
        End Function


        ''' <summary>
        ''' Fügt einen Eintrag in die Collection 'ConnectionStrings' ein bzw. überschreibt diesen.
        ''' </summary>
        ''' <param name="pConnStringSetting">Das ConnectionStringSettings-Element, inkl. Name, ConnectionString, ProviderName (Eigenschaften), welches als neuer Eintrag in die ConnectionStrings-Collection eingefügt werden soll. Für den Namen muss der Key aus der ConnectionStrings-Collection verwendet werden!</param>
        ''' <param name="pstrExeFilePath">Der Pfad der EXE-Date, zu der man die Konfigurationseinstellungen will. Lässt man den Wert leer, wird die EXE-Datei verwendet, von der aus diese Funktion aufgerufen wird.</param>
        ''' <returns>True, wenn der Eintrag gespeichert werden konnte.</returns>
        ''' <remarks></remarks>
        Public Shared Function SetConnStringSetting(pConnStringSetting As ConnectionStringSettings, Optional pstrExeFilePath As String = "") As Boolean
            Dim lbolSuccess As Boolean = False
            Try
                Dim lobjConfig As Configuration = GetConfig(pstrExeFilePath)
                ' Removing by name before adding makes the call replace an existing entry with the
                ' same name. This is why the comment above requires the collection key as Name.
                lobjConfig.ConnectionStrings.ConnectionStrings.Remove(pConnStringSetting.Name)
                lobjConfig.ConnectionStrings.ConnectionStrings.Add(pConnStringSetting)
                lobjConfig.Save(ConfigurationSaveMode.Modified)
                lbolSuccess = True
            Catch ex As Exception
            End Try
            Return lbolSuccess
        End Function


        ''' <summary>
        ''' Steuert das in der app.config explizit angebbare Absolute Minimum CLR-Security-Feature (Element loadFromRemoteSources).
        ''' </summary>
        ''' <param name="pbolEnable">True = Option wird aktiviert. False = Option wird deaktiviert.</param>
        ''' <returns></returns>
        ''' <remarks>runtime.loadFromRemoteSources: Gibt an, ob das Absolute Minimum CLR-Security-Feature standardmäßig aktiviert (true), deaktiviert (false) oder gar nicht angegeben (nicht vorhanden) ist. Der Standard ist False. Siehe auch: https://docs.microsoft.com/de-de/dotnet/framework/configure-apps/file-schema/runtime/loadfromremotesources-element</remarks>
        Public Shared Function SetLoadFromRemoteSources(pbolEnable As Boolean, ByRef prefstrErrMsg As String, Optional pstrExeFilePath As String = "") As Boolean
            Dim lbolSuccess As Boolean = False
            ' The message is reset on every call, so an old text is never returned with a new
            ' result.
            prefstrErrMsg = ""
            Try
                Dim lstrValFilePath As String = pstrExeFilePath
                If String.IsNullOrEmpty(lstrValFilePath) Then lstrValFilePath = AppConfigHelper.GetExeFilePath()
                If String.IsNullOrEmpty(lstrValFilePath) Then
                    prefstrErrMsg = "AppConfigHelper.SetLoadFromRemoteSources: Die Programm-Datei konnte nicht ermittelt werden."
                    Exit Try
                End If
                ' Same naming convention that OpenExeConfiguration uses: for "App.exe" the file is
                ' "App.exe.config".
                Dim lstrConfigFilePath As String = lstrValFilePath & ".config"
                If Not IO.File.Exists(lstrConfigFilePath) Then
                    ' When there is no config file yet, a minimal one with only the
                    ' <configuration> root is created, so the load below always finds a root
                    ' element.
                    Dim lnewDoc As New XDocument(New XElement("configuration"))
                    lnewDoc.Save(lstrConfigFilePath)
                End If
                Dim lobjXMLDoc As XDocument = XDocument.Load(lstrConfigFilePath)
                Dim lobjRoot As XElement = lobjXMLDoc.Root
                'Der untergeordnete Bereich <runtime> muss angefügt werden, sofern er noch nicht besteht.
                Const lstrNameSpaceName As String = "runtime"
                ' <runtime> and <loadFromRemoteSources> are only added if missing. Existing
                ' elements and their other content stay as they are.
                Dim lobjNSCollection As XElement = lobjRoot.Element(lstrNameSpaceName)
                If IsNothing(lobjNSCollection) Then
                    lobjNSCollection = New XElement(lstrNameSpaceName)
                    lobjRoot.Add(lobjNSCollection)
                End If
                'Jetzt muss das Absolute Minimum CLR-Security-Feature als solches gesucht bzw. angefügt werden.
                Const lstrNameSpaceKey As String = "loadFromRemoteSources"
                Dim lobjSetFeat As XElement = lobjNSCollection.Element(lstrNameSpaceKey)
                If IsNothing(lobjSetFeat) Then
                    lobjSetFeat = New XElement(lstrNameSpaceKey)
                    lobjNSCollection.Add(lobjSetFeat)
                End If
                Dim lstrVal As String = If(pbolEnable = True, "true", "false")
                ' A missing "enabled" attribute counts as "" and therefore always differs from
                ' "true"/"false", so it gets written. If the value already matches, the file is
                ' not rewritten.
                If (If(Not IsNothing(lobjSetFeat.Attribute("enabled")), lobjSetFeat.Attribute("enabled").Value, "")) <> lstrVal Then
                    lobjSetFeat.SetAttributeValue("enabled", lstrVal)
                    'Datei speichern
                    lobjXMLDoc.Save(lstrConfigFilePath)
                End If

                ' True also covers the case where nothing had to be changed.
                lbolSuccess = True
            Catch ex As Exception
                ' On failure the caller gets a readable, shortened message through the ByRef
                ' parameter, and the return value stays False.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lbolSuccess
        End Function

    End Class

End Namespace
