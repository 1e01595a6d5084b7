' Implements the main window of a measurement import tool. Startup settings are collected from
' key=value command-line arguments, the registry and an ini file into the AppSettings singleton,
' and they are checked before the view model is initialised. The user then drags measurement XML
' text onto a grid of project positions. Each accepted drop is parsed and added to the view model
' as new measurement rows. Those rows are written to the database through SaveToDB, either from
' the accept button or when the window closes. All shared state lives in AppSettings.Instance and
' in the view model held in DataContext.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.IO
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media.Effects
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace Windows
Partial Public Class MainWindow

#Region "Commands"
    'Funktion 	Kurzform 	Langform 
    'Farbe auslesen 	-R 	-RGB 
    'Aufmass auslesen 	-A 	Aufmass=0 oder Aufmass=1
    'Suchen Undefiniert 	-SU 	
    'Suchen alles 	-S 	
    'Sortiere nach Kürzel 	-SK 	
    'Sortiere nach Alphabet 	-SA 	
    'Filtere nach Farbe 	-FC 	
    'Filter nach TagName 	-Ft 	FT:[TagName] 	Kürzel der Textbox 
    'Suchbegriff wie (a|b) 	-Ff 	
    'Name der Textbox Suchen as Kürzel oder Allnames true oder false 	-N 	MASYS, ALLE, EINS 	
    'Projektnummer Suchen 	-P 	PrjNr
#End Region

    ''' <summary>
    ''' Runs when the hide-measurements checkbox is toggled. It copies the new state into the view
    ''' model and rebinds the positions grid, so the grid filter is re-applied right away.
    ''' </summary>
    Private Sub chkAufmasseAusblenden_CheckedChanged(sender As Object, e As RoutedEventArgs)
        Try
            ' IsChecked is a nullable Boolean, and comparing it with True turns the indeterminate
            ' state (Nothing) into False.
            GetViewModel().AufmasseAusblenden = chkAufmasseAusblenden.IsChecked = True
            radgrdPositionen.Rebind()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.MainWindow_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closing with unsaved rows offers three choices. Cancel keeps the window open. No closes the
    ''' window and discards the new rows. Yes saves the rows first, and the window closes only if
    ''' the save succeeds.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If GetViewModel().GetNeueAufmassPositionen().Count > 0 Then
                Dim nMessageBoxResult As MessageBoxResult = MessageBox.Show("Neu hinzugefügte Aufmaß-Positionen speichern?", "Fenster schließen.", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, MessageBoxResult.Yes)
                If nMessageBoxResult = MessageBoxResult.Cancel Then
                    e.Cancel = True
                    Return
                End If
                If nMessageBoxResult = MessageBoxResult.Yes Then
                    ' SaveToDB also returns False when the user declines the overwrite warning, so
                    ' that choice keeps the window open as well.
                    If [SaveToDB]() = False Then
                        e.Cancel = True
                        Return
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.MainWindow_Closing()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The steps must run in this order. Settings are parsed first, because Init reads them from
    ''' AppSettings. InitControls and Init then run before the first Rebind, so the grid shows data
    ''' that is already loaded.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            '<Parameter name="Aufmass">1</Parameter>
            '<Parameter name="VelveLorUser">...</Parameter>
            '<Parameter name="PrjNr">124</Parameter>
            '<Parameter name="DatabasePath">C:\WinDaten\Part3_Temp</Parameter>
            If Not GetAppSettings(System.Environment.GetCommandLineArgs) Then
                ' If any required parameter is missing or invalid, the window closes right after
                ' GetAppSettings has shown its message.
                Close()
                Exit Sub
            End If

            InitControls()
            With Classes.AppSettings.Instance
                ' MitAufmass is converted with CBool here. By this point GetAppSettings has
                ' already made sure it holds either True or False.
                GetViewModel().Init(.DataAccess, .PrjNr, .VelveLorUser, CBool(.MitAufmass), .Nachkommastellen, .VariantenNr, .ProjekDBName)
            End With

            radgrdPositionen.Rebind()

            ' The usage hint appears on every start until the user turns it off in the hint
            ' dialog.
            If My.Settings.BedienHinweisAnzeigen = True Then
                Dim nHintWindow As Window.HintWindow = New Window.HintWindow()
                With nHintWindow
                    .Title = "WinCAD 3D Aufmaß-Import: Bedienungs-Hinweis"
                    .Hint = "Bitte starten Sie WinCAD 3D, haken Sie die Ziel-Projekt-Positionen im Aufmaß-Import-Fenster an und ziehen Sie die Aufmaßdaten vom WinCAD 3D-Programm aufs Aufmaß-Import-Fenster."
                    .Owner = Me
                    .ShowDialog()
                    ' The setting is saved only when it becomes False. If it stays True, nothing
                    ' needs saving because the stored value is unchanged.
                    My.Settings.BedienHinweisAnzeigen = .ShowHintAgain
                    If My.Settings.BedienHinweisAnzeigen = False Then
                        My.Settings.Save()
                    End If
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.MainWindow_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Copies the view model's hide-measurements flag into the checkbox, so the control starts in
    ''' step with the model.
    ''' </summary>
    Private Sub InitControls()
        chkAufmasseAusblenden.IsChecked = GetViewModel().AufmasseAusblenden
    End Sub

    ''' <summary>
    ''' The details of a position list its measurement rows.
    ''' </summary>
    Private Sub radgrdPositionen_LoadingRowDetails(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs)
        ' Each row's details area shows the measurement rows of that row's ProjektPosViewModel.
        Dim nGrid As RadGridView = TryCast(e.DetailsElement, RadGridView)
        If nGrid IsNot Nothing Then nGrid.ItemsSource = CType(e.Row.DataContext, Classes.ViewModels.ProjektPosViewModel).AufmassPositionen
    End Sub

    Private Sub radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' The window closes only after a successful save. A failed or declined save leaves it open,
    ''' and the unsaved rows stay in place.
    ''' </summary>
    Private Sub radbtnUebernehmen_Click(sender As Object, e As RoutedEventArgs)
        Try
            If [SaveToDB]() Then
                Close()
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.radbtnUebernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The drop effect is Copy only when three things are true: the drag carries string data, at
    ''' least one project position is selected, and the text passes the XML format check. Otherwise
    ''' the effect is None and the cursor shows that no drop is possible. Setting Handled stops the
    ''' grid from applying its own drag handling.
    ''' </summary>
    Private Sub radgrdPositionen_DragOver(sender As Object, e As DragEventArgs)
        Try
            Dim nEffects As DragDropEffects = DragDropEffects.None

            If e.Data.GetDataPresent(GetType(String)) Then
                Dim sourceValue As String = TryCast(e.Data.GetData(GetType(String)), String)

                'WinCAD3D-Version ab 16.12.
                'Aufmaß-Import:.
                If GetViewModel().IstProjektPosSelektiert() AndAlso Classes.WinCAD3DAufmass.CheckDragAndDropXMLTextFormat(sourceValue) Then
                    nEffects = DragDropEffects.Copy
                End If

            End If
            e.Effects = nEffects
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.radgrdPositionen_DragOver()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the DragOver checks on the dropped text. Only data that passes both checks is parsed
    ''' and imported.
    ''' </summary>
    Private Sub radgrdPositionen_Drop(sender As Object, e As DragEventArgs)
        Try
            Dim sourceValue As String = TryCast(e.Data.GetData(GetType(String)), String)

            'WinCAD3D-Version ab 16.12.
            'Aufmaß-Import:.
            If GetViewModel().IstProjektPosSelektiert() AndAlso Classes.WinCAD3DAufmass.CheckDragAndDropXMLTextFormat(sourceValue) = True Then

                'Log-File
                If Classes.AppSettings.Instance.Logging Then
                    ' The log file is deleted before the text is written, so it holds only the
                    ' text of the latest drop.
                    Dim nLogFile As String = Classes.AppSettings.Instance.VelveLorDatenPfad & "\WinCADImporterLog.txt"
                    If File.Exists(nLogFile) Then
                        File.Delete(nLogFile)
                    End If
                    File.AppendAllText(nLogFile, sourceValue & vbCrLf)
                End If

                ' The XML text is turned into a list of measurement objects. These are added to
                ' the view model as new rows, which GetNeueAufmassPositionen later returns for
                ' saving.
                Dim nAufmasse As List(Of Classes.WinCAD3DAufmass) = Classes.WinCAD3DAufmass.ReadAufmasseFromDragAndDropXMLText(sourceValue)

                GetViewModel().AddWinCAD3DAufmasse(nAufmasse)
                ' Called with False once the import has been added.
                GetViewModel().ProjektPosSelektieren(False)

            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.radgrdPositionen_Drop()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Setting Language from the current culture makes WPF format numbers and dates in bindings
    ''' with the user's regional settings. Without it, WPF would use its en-US default.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
    End Sub

    ''' <summary>
    ''' Reads and checks every startup parameter and stores it in AppSettings.Instance. It returns
    ''' True only when execution reaches the end of the Try block. Each failed check shows a message
    ''' and leaves through Exit Function, so it returns False. Any exception also results in False.
    ''' </summary>
    Private Function GetAppSettings(pCmdLineArgs() As String) As Boolean
        Dim nOK As Boolean = False
        Try
            Dim nValue As String = ""
            Dim nValueInt As Integer = 0
            Dim nDic As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            ' Each argument is split at its first '='. For example, "PrjNr=124" gives key "PrjNr"
            ' and value "124", and "A=b=c" gives key "A" and value "b=c". An argument without '='
            ' becomes a key with an empty value; the first element, the program path, is normally
            ' one of these. Keys are compared without regard to case. A repeated key makes Add
            ' throw, which the Catch turns into a False result.
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim nTmp As String = pCmdLineArgs(i)
                Dim nIndex As Integer = nTmp.IndexOf("=")
                Dim nKey As String = If(nIndex >= 0, nTmp.Substring(0, nIndex), nTmp)
                Dim nValue1 As String = If(nIndex >= 0, nTmp.Substring(nIndex + 1), "")
                nDic.Add(nKey, nValue1)
            Next

            Classes.AppSettings.Instance.VelveLorPfadServer = ""
            If nDic.TryGetValue("VelveLorPfadServer", nValue) Then
                Classes.AppSettings.Instance.VelveLorPfadServer = nValue
            End If
            ' If no server path was passed as an argument, the path is read from the 32-bit
            ' registry view under HKLM. If the registry has no value either, the path stays empty.
            If String.IsNullOrEmpty(Classes.AppSettings.Instance.VelveLorPfadServer) Then
                'z.B.\\server\velvelor
                Dim nVelveLorPath As String = Common.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                ' The trailing backslash is removed, so "\\server\velvelor\" becomes
                ' "\\server\velvelor".
                Classes.AppSettings.Instance.VelveLorPfadServer = If(String.IsNullOrEmpty(nVelveLorPath), String.Empty, nVelveLorPath.TrimEnd("\"c))
            End If
            ' The ini file must exist because both the logging switch and the SQL credentials
            ' below are read from it.
            If File.Exists(Classes.AppSettings.Instance.CalsaVexIniDateiPfad) = False Then
                MessageBox.Show("calsavex.ini nicht gefunden" & vbCrLf & "Dateipfad: " & Classes.AppSettings.Instance.CalsaVexIniDateiPfad, "WinCADImporter - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            'calsavex.ini: [WinCADImporter] Logging=1
            Classes.AppSettings.Instance.Logging = False
            ' Logging is switched on only when the value is exactly "1". A missing key or any
            ' other value leaves it off.
            nValue = Common.Classes.IniFileHelper.ReadFromIni("WinCADImporter", "Logging", "", Classes.AppSettings.Instance.CalsaVexIniDateiPfad)
            If String.Equals(nValue, "1", StringComparison.InvariantCultureIgnoreCase) Then
                Classes.AppSettings.Instance.Logging = True
            End If

            '<Parameter name="Aufmass">1</Parameter>
            Classes.AppSettings.Instance.MitAufmass = Nothing
            ' Only the values "0" and "1" are recognised. Any other value, or a missing key,
            ' leaves MitAufmass as Nothing, and the check below then rejects it.
            If nDic.TryGetValue("Aufmass", nValue) Then
                If nValue.Equals("1", StringComparison.InvariantCultureIgnoreCase) Then
                    Classes.AppSettings.Instance.MitAufmass = True
                End If
                If nValue.Equals("0", StringComparison.InvariantCultureIgnoreCase) Then
                    Classes.AppSettings.Instance.MitAufmass = False
                End If
            End If
            If IsNothing(Classes.AppSettings.Instance.MitAufmass) Then
                MessageBox.Show("Parameter 'Aufmass' fehlt oder falsches Format. (Bsp. für gültiges Format: Aufmass=""0"" oder Aufmass=""1"")", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            '<Parameter name="VelveLorUser">...</Parameter>
            Classes.AppSettings.Instance.VelveLorUser = ""
            If nDic.TryGetValue("VelveLorUser", nValue) Then
                Classes.AppSettings.Instance.VelveLorUser = nValue
            End If
            If String.IsNullOrEmpty(Classes.AppSettings.Instance.VelveLorUser) Then
                MessageBox.Show("Parameter 'VelveLorUser' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            '<Parameter name="PrjNr">124</Parameter>
            Classes.AppSettings.Instance.PrjNr = ""
            If nDic.TryGetValue("PrjNr", nValue) Then
                Classes.AppSettings.Instance.PrjNr = nValue
            End If
            If String.IsNullOrEmpty(Classes.AppSettings.Instance.PrjNr) Then
                MessageBox.Show("Parameter 'PrjNr' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            '<Parameter name="VariantenNr">0</Parameter>
            Classes.AppSettings.Instance.VariantenNr = -1
            ' -1 marks the value as missing. Text that is not a number fails TryParse and keeps
            ' -1, and a parsed negative number is rejected too. So "VariantenNr=0" is accepted,
            ' while "VariantenNr=x" or "VariantenNr=-2" is not. Nachkommastellen below follows the
            ' same rule.
            If nDic.TryGetValue("VariantenNr", nValue) AndAlso Integer.TryParse(nValue, nValueInt) Then
                Classes.AppSettings.Instance.VariantenNr = nValueInt
            End If
            If Classes.AppSettings.Instance.VariantenNr < 0 Then
                MessageBox.Show("Parameter 'VariantenNr' fehlt oder falsches Format. (Bsp. für gültiges Format: VariantenNr=""0"")", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            '<Parameter name="Nachkommastellen">2</Parameter>
            Classes.AppSettings.Instance.Nachkommastellen = -1
            If nDic.TryGetValue("Nachkommastellen", nValue) AndAlso Integer.TryParse(nValue, nValueInt) Then
                Classes.AppSettings.Instance.Nachkommastellen = nValueInt
            End If
            If Classes.AppSettings.Instance.Nachkommastellen < 0 Then
                MessageBox.Show("Parameter 'Nachkommastellen' fehlt oder falsches Format. (Bsp. für gültiges Format: Nachkommastellen=""2"")", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Function
            End If

            '<Parameter name="FirmenNr">0</Parameter>
            Classes.AppSettings.Instance.DataAccess = New Common.Classes.DataAccess()
            With Classes.AppSettings.Instance.DataAccess

                .FirmenNr = 0
                ' The company number must be greater than zero. For example, "FirmenNr=0" or
                ' "FirmenNr=abc" both leave it at 0 or below, and the parameter is reported as
                ' missing.
                If nDic.TryGetValue("FirmenNr", nValue) AndAlso Int32.TryParse(nValue, nValueInt) Then
                    .FirmenNr = nValueInt
                End If
                If .FirmenNr <= 0 Then
                    MessageBox.Show("Parameter 'FirmenNr' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                '<Parameter name="DatabaseTyp">SQL</Parameter>
                .DBType = Common.Classes.DataAccess.EnumDBType.Undefined
                If nDic.TryGetValue("DatabaseTyp", nValue) Then
                    ' The type is matched without regard to case, so "SQL", "Sql" and "sql" all
                    ' select SQL. Any other text leaves the type Undefined, and the check below
                    ' then rejects it.
                    Select Case nValue.ToLower()
                        Case "sql"
                            .DBType = Common.Classes.DataAccess.EnumDBType.SQL
                        Case "jet"
                            .DBType = Common.Classes.DataAccess.EnumDBType.JET
                    End Select
                End If
                If .DBType = Common.Classes.DataAccess.EnumDBType.Undefined Then
                    MessageBox.Show("Parameter 'DatabaseTyp' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                '<Parameter name="DatabasePath">C:\WinDaten\Part3_Temp</Parameter>
                If .DBType = Common.Classes.DataAccess.EnumDBType.JET Then
                    .DatabasePath = Classes.AppSettings.Instance.VelveLorDatenPfad
                    If nDic.TryGetValue("DatabasePath", nValue) Then
                        .InsertJETDBPath(Classes.AppSettings.Instance.ProjekDBName, nValue)
                    End If
                    ' When the key is missing, TryGetValue sets nValue to Nothing, so this check
                    ' also catches an absent DatabasePath, not only an empty one.
                    If String.IsNullOrEmpty(nValue) Then
                        MessageBox.Show("Parameter 'DatabasePath' fehlt." & vbCrLf & "Erforderliche Velvelor-Version: 14.4.1", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If
                End If
                ' For SQL, the server, user and password come from the [Version] section of the
                ' ini file, not from the command line.
                If .DBType = Common.Classes.DataAccess.EnumDBType.SQL Then
                    .Server = Common.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "", Classes.AppSettings.Instance.CalsaVexIniDateiPfad)
                    .User = Common.Classes.IniFileHelper.ReadFromIni("Version", "SQLUser", "", Classes.AppSettings.Instance.CalsaVexIniDateiPfad)
                    .Password = Common.Classes.IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", Classes.AppSettings.Instance.CalsaVexIniDateiPfad)

                End If

            End With

            nOK = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.GetAppSettings()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return nOK
    End Function

    ''' <summary>
    ''' Casts DataContext to the main view model. An empty DataContext yields Nothing. A DataContext
    ''' of another type shows an error message, and the function then also returns Nothing.
    ''' </summary>
    Private Function GetViewModel() As Classes.ViewModels.MainWindowViewModel
        Dim nRet As Classes.ViewModels.MainWindowViewModel = Nothing
        Try
            nRet = CType(DataContext, Classes.ViewModels.MainWindowViewModel)
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.GetViewModel()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return nRet
    End Function


    ''' <summary>
    ''' Returns True only after the new rows have been handed to the view model for insertion. It
    ''' returns False if the user cancels the overwrite warning or if an exception occurs.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        Dim nRet As Boolean = False
        Try
            Dim nPosis As List(Of Projek_Position2)
            With Classes.AppSettings.Instance
                ' Loads the positions of the current project and variant fresh from the database,
                ' then flattens them into one list of stored measurement rows. These are compared
                ' with the new rows below.
                nPosis = Projek_Position2.GetPositionenByPrjNr(.DataAccess, .PrjNr, True, .VariantenNr, .ProjekDBName)
            End With

            Dim nAufmassPosis As List(Of Projek_AufmassPosition) = nPosis.SelectMany(Function(x) x.AufmassPositionen).ToList()
            Dim nIstAufmassDatenVorhanden As Boolean = False
            For Each aufmassPosi As Projek_AufmassPosition In GetViewModel().GetNeueAufmassPositionen()
                ' A new row counts as already stored when an existing row has the same project
                ' number and the same key, both compared without regard to case. The first match
                ' ends the search, because one match is enough to show the warning.
                Dim nIndex As Integer = nAufmassPosis.FindIndex(Function(x) String.Equals(x.PrjNr, aufmassPosi.PrjNr, StringComparison.InvariantCultureIgnoreCase) And String.Equals(x.Schluessel, aufmassPosi.Schluessel, StringComparison.InvariantCultureIgnoreCase))
                If nIndex >= 0 Then
                    nIstAufmassDatenVorhanden = True
                    Exit For
                End If
            Next
            If nIstAufmassDatenVorhanden Then
                Dim nText As String = "Hinweis:" & vbCrLf
                nText &= "Bereits existierende Aufmaß-Daten werden mit den importierten Aufmaß-Daten überschrieben."
                ' Cancel is the default button. Any answer other than OK ends the save with False,
                ' before anything is written.
                If MessageBox.Show(nText, "Aufmaße speichern", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation, MessageBoxResult.Cancel) <> MessageBoxResult.OK Then
                    Exit Function
                End If
            End If

            ' The actual database write is left to the view model, which uses the DataAccess set
            ' up in GetAppSettings.
            GetViewModel().InsertAufmassPositionenToDB(Classes.AppSettings.Instance.DataAccess)

            nRet = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindow.SaveToDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return nRet
    End Function


End Class
End Namespace
