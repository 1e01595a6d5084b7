' Backs a WPF window that imports or exports data, configured entirely from the process command
' line. initWindow must run first: it builds PelsariaArguments from arguments of the form
' Key=Value and then uses Modus and AdressArt to set the title, the visible grids and comboboxes,
' and the button text for the bound view. ExecuteExportAsync and ExecuteImportAsync hand the
' actual work to the shared AlvaRiaModel.ExecuteImportExport on a background task, holding
' NotLoading at False meanwhile. Import takes two clicks: the first fills PelsariaCSVRow from
' AlvaRiaModel.BuchungenImport, and the second writes back only the selected rows and runs again.
' Results that carry an error are reported through ResultToMsgBox.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports AlvaRia.Logic.Logic
Imports AlvaRia.Logic.Model


Public Class PelsariaViewModel
    Inherits PropertyChangedBase

    ' -- CONSTRUCTOR --
    ' ---*---*---*---*---*---*
    Public Sub New()

    End Sub

    ' -- LOCALS --
    ' ---*---*---*---*---*---*
    Private _pelsariaCSVRow As ObjectModel.ObservableCollection(Of Global.Classes.PelsariaCSVRow) = New ObjectModel.ObservableCollection(Of Global.Classes.PelsariaCSVRow)
    ''' <summary>
    ''' Stays Nothing when the command line could not be converted; every method except initWindow
    ''' reads it without a null check, so initWindow has to succeed before they are used.
    ''' </summary>
    Private _pelsariaArguments As AlvaRiaArguments
    Private _importExportButtonText As String = ""
    ''' <summary>
    ''' The defaults show the import layout with an empty button text, which is what remains if
    ''' Modus is neither IMPORT nor EXPORT.
    ''' </summary>
    Private _importGridVisibility As Visibility = Visibility.Visible
    Private _exportGridVisibility As Visibility = Visibility.Collapsed
    Private _titleTextBlock As String = ""
    Private _gridComboboxKostenstelle1 As Visibility = Visibility.Collapsed
    Private _gridComboboxKostenstelle2 As Visibility = Visibility.Collapsed
    Private _filepathGrid1 As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' Bound to the view and set to False while a background run is in progress.
    ''' </summary>
    Private _notloading As Boolean = True

    ''' <summary>
    ''' Each pair holds a stored key and its German display text for the Kostenstelle1 choice.
    ''' WARTUNGSPROJEKTNR also appears in the Kostenstelle2 list.
    ''' </summary>
    Private ReadOnly _kostenstelle1KeyValuePair As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("PROJEKTNR", "Projektnummer"),
        New KeyValuePair(Of String, String)("BAUSTELLE", "Baustelle"), New KeyValuePair(Of String, String)("PROJEKTART", "Projektart"),
        New KeyValuePair(Of String, String)("WARTUNGSPROJEKTNR", "Wartungsprojektnummer")
        }

    Private ReadOnly _kostenstelle2KeyValuePair As New List(Of KeyValuePair(Of String, String)) From {
        New KeyValuePair(Of String, String)("SACHBEARBEITER", "Sachbearbeiter"),
        New KeyValuePair(Of String, String)("WARTUNGSPROJEKTNR", "Wartungsprojektnummer")
        }


    ' -- METHODES --
    ' ---*---*---*---*---*---*
    Public Sub initWindow()

        ' Returns Nothing after showing a message box if a parameter is missing or malformed,
        ' which leads to the FEHLER title below.
        PelsariaArguments = ConvertParametersToPelsariaArguments()
        ' Progress lives on the shared AlvaRiaModel, so this starting text is visible to anything
        ' else bound to it. The reset paths in the Execute methods restore the same text.
        Progress.ProgressMsg1 = "Warte auf Start"

        If Not IsNothing(PelsariaArguments) Then
            Dim strAdressArt As String = PelsariaArguments.AdressArt
            ' Only the exact values Lieferant and Kunde are turned into plural forms for the
            ' title. Any other AdressArt appears unchanged, e.g. Modus Export with AdressArt Kunde
            ' gives "Pelsaria Export - Kunden".
            Select Case strAdressArt
                Case "Lieferant"
                    strAdressArt = "Lieferanten"
                Case "Kunde"
                    strAdressArt = "Kunden"
            End Select
            TitleTextBlock = "Pelsaria " & PelsariaArguments.Modus & " - " & strAdressArt
        Else
            TitleTextBlock = "FEHLER"
            ' Leaves every visibility at its default, so the window shows no mode-specific layout.
            Exit Sub
        End If


        ' Modus is upper-cased here, so "import", "Import" and "IMPORT" all select the import
        ' layout.
        Select Case UCase(PelsariaArguments.Modus)

            Case "IMPORT"
                ImportGridVisibility = Visibility.Visible
                ExportGridVisibility = Visibility.Collapsed
                ImportExportButtonText = "Datei einlesen"
                ' Reads MitBelegen, which ConvertParametersToPelsariaArguments always passes as
                ' False, so FilepathGrid1 starts collapsed.
                CheckMitBelegeVisibility()
            Case "EXPORT"

                ImportGridVisibility = Visibility.Collapsed
                ExportGridVisibility = Visibility.Visible
                ImportExportButtonText = "Exportieren"
                ' Unlike the title mapping, this test ignores case. Only customer exports get the
                ' two Kostenstelle comboboxes.
                If PelsariaArguments.AdressArt.ToUpper.Equals("KUNDE") Then
                    GridComboboxKostenstelle1 = Visibility.Visible
                    GridComboboxKostenstelle2 = Visibility.Visible
                Else
                    GridComboboxKostenstelle1 = Visibility.Collapsed
                    GridComboboxKostenstelle2 = Visibility.Collapsed
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Returns False and shows every collected problem in one error box. Only the folder part of
    ''' DateiPfad is checked, so the file itself need not exist yet.
    ''' </summary>
    Private Function preflightCheck() As Boolean
        'Check alles beim 'Exportieren'
        preflightCheck = True
        Dim strErrorlist As New List(Of String)

        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(PelsariaArguments.DateiPfad)) Then
            preflightCheck = False
            strErrorlist.Add("Datei """ & PelsariaArguments.DateiPfad & """ konnte nicht gefunden werden. Überprüfen Sie den Dateipfad!")

        End If


        If Not preflightCheck Then
            MessageBox.Show(String.Join(Environment.NewLine, strErrorlist), "Fehler gefunden", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Function


    Public Sub CheckMitBelegeVisibility()
        If PelsariaArguments.MitBelegen = True Then
            FilepathGrid1 = Visibility.Visible
        Else
            FilepathGrid1 = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any immediate subfolder name begins with four digits from 1900 to 2199,
    ''' e.g. "2019_Archiv" or "2105". It does not search deeper, and a folder with no subfolders
    ''' gives False. GetDirectories throws if pstrDirectoryPath does not exist.
    ''' </summary>
    Function checkAblageDirectory(pstrDirectoryPath As String) As Boolean
        checkAblageDirectory = False
        Dim strDirectories = IO.Directory.GetDirectories(pstrDirectoryPath).ToList
        For Each strDir In strDirectories
            ' Splitting on the separator and taking the last piece leaves only the subfolder's own
            ' name for the regex.
            Dim strSplittedDirectory = strDir.Split(IO.Path.DirectorySeparatorChar)
            Dim strLastDirectory = strSplittedDirectory.Last
            If Not checkAblageDirectory And Regex.IsMatch(strLastDirectory, "^(19|20|21)[0-9][0-9]") Then
                checkAblageDirectory = True
            End If
        Next
    End Function

    Function ConvertParametersToPelsariaArguments() As AlvaRiaArguments
        Dim arguments As String()
        ' Element 0 is the program path, which has no '=' and so is stored as a key with an empty
        ' value.
        arguments = Environment.GetCommandLineArgs

        '_______________________________
        ' Check: Alle Parameter vorhanden
        Dim strCmdParameterDictionary = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

        For i = 0 To arguments.Length - 1

            Dim arg = arguments(i)
            Dim sep = arg.IndexOf("=")

            ' Splits at the first '=' only, so "SQLPassword=a=b" yields key SQLPassword and value
            ' "a=b". An argument without '=' becomes a key with an empty value.
            Dim key = If(sep < 0, arg, arg.Substring(0, sep))
            Dim value = If(sep < 0, "", arg.Substring(sep + 1))

            ' Add throws on a repeated key, including one that differs only in case. This loop
            ' runs before the Try, so that exception is not turned into the message box below.
            strCmdParameterDictionary.Add(key, value)

        Next


        Try

            Dim RequiredAlvaRiaArguments As New List(Of String)

            ' The names come from NameOf, so they must match both the AlvaRiaArguments property
            ' names and the command-line keys.
            Dim listOfRequiredParameter As New List(Of String) From {
                NameOf(AlvaRiaArguments.Modus),
                NameOf(AlvaRiaArguments.FirmenNr),
                NameOf(AlvaRiaArguments.VelvelorDataDir),
                NameOf(AlvaRiaArguments.DBType),
                NameOf(AlvaRiaArguments.SQLServer),
                NameOf(AlvaRiaArguments.SQLUser),
                NameOf(AlvaRiaArguments.SQLPassword),
                NameOf(AlvaRiaArguments.AdressArt),
                NameOf(AlvaRiaArguments.StandardBankKonto),
                NameOf(AlvaRiaArguments.UserNr),
                NameOf(AlvaRiaArguments.WDUserDisplayName)
            }

            Dim listOfOptionalParameter As New List(Of String) From {
                NameOf(AlvaRiaArguments.Kostenstelle1),
                NameOf(AlvaRiaArguments.Kostenstelle2)
            }


            ' Collects every missing name before failing, so one message lists all of them.
            For Each requiredParameter In listOfRequiredParameter
                If Not strCmdParameterDictionary.Keys.Contains(requiredParameter) Then
                    RequiredAlvaRiaArguments.Add(requiredParameter)
                Else
                    'always testing if type of parameter is a string => change this if some other type is needed,
                    If Not strCmdParameterDictionary(requiredParameter).GetType Is GetType(String) Then Throw New ArgumentException("Parameter " & requiredParameter & " ist kein String! Beende Ausführung!")
                End If
            Next

            ' With Modus and UserNr missing, the message reads "Folgende Parameter fehlen: Modus,
            ' UserNr". The Catch below displays it and the method returns Nothing.
            If RequiredAlvaRiaArguments.Count > 0 Then Throw New ArgumentException("Folgende Parameter fehlen: " & Join(RequiredAlvaRiaArguments.ToArray, ", "), "Parameterprüfung")

            ' FirmenNr and UserNr go through CType to Integer, so a non-numeric value throws.
            ' The Catch below reports it, and this method then returns Nothing. VelvelorDataDir
            ' is passed for both the data directory and the program directory.
            Dim newAlvaRiaArguments = New AlvaRiaArguments(strCmdParameterDictionary("VelvelorDataDir"), ' strVelvelorData,
                                                                                  strCmdParameterDictionary("Modus"), 'intModus,
                                                                                  "Buchungsstapel", 'intBuchungsStapel,
                                                                                  CType(strCmdParameterDictionary("FirmenNr"), Integer), ' fnr,
                                                                                  strCmdParameterDictionary("VelvelorDataDir"), 'strProgramDir,
                                                                                  strCmdParameterDictionary("DBType"), 'strDBType,
                                                                                  strCmdParameterDictionary("SQLServer"), 'strServerName,
                                                                                  strCmdParameterDictionary("SQLUser"), 'SQLUser
                                                                                  strCmdParameterDictionary("SQLPassword"), 'SQLPassword
                                                                                  strCmdParameterDictionary("AdressArt"), 'strAdressArt
                                                                                  False, 'blnMitBelegen,
                                                                                  Date.Now, 'dtimBuchungsDatumVon,
                                                                                  Date.Now, 'dtimBuchungsDatumBis,
                                                                                  strCmdParameterDictionary("StandardBankKonto"), 'strStandardBankKonto,
                                                                                  True, 'blnWithOPost = True,
                                                                                  True, 'blnWithRPost = True,
                                                                                  False, 'blnWithAPost = False,
                                                                                  False, 'blnForceAbcDriveLetter = False,
                                                                                  True, 'blnStrictCheck = False,
                                                                                  Date.Now, 'dtimErstellungsDatumVon = Date.Now,
                                                                                  False, 'blnNurKreditorDebitorAbgleich = False
                                                                                  False, 'blnBicIbanAufBankBanktransfer = False
                                                                                  False, 'blnPostenNurUeberSachkonto = False
                                                                                  False, 'blnSachkontonummerBargeschaeft = False
                                                                                  CType(strCmdParameterDictionary("UserNr"), Integer),
                                                                                  strCmdParameterDictionary("WDUserDisplayName"))

            ' The optional Kostenstelle values are assigned only when present; otherwise the
            ' constructor's values stay.
            If strCmdParameterDictionary.ContainsKey("Kostenstelle1") Then
                newAlvaRiaArguments.Kostenstelle1 = (strCmdParameterDictionary("Kostenstelle1"))
            End If
            If strCmdParameterDictionary.ContainsKey("Kostenstelle2") Then
                newAlvaRiaArguments.Kostenstelle2 = (strCmdParameterDictionary("Kostenstelle2"))
            End If

            ' When DateiPfad names an existing folder, a generated file name is appended so later
            ' steps get a full file path, e.g. FirmenNr 5 and Modus Export give the folder plus
            ' EX_Pelsaria_Export_5_<timestamp>.csv.
            If IO.Directory.Exists(newAlvaRiaArguments.DateiPfad) Then
                newAlvaRiaArguments.DateiPfad &= IO.Path.DirectorySeparatorChar & GenerateDefaultFileName(strCmdParameterDictionary("FirmenNr"), strCmdParameterDictionary("Modus"))
            End If

            ConvertParametersToPelsariaArguments = newAlvaRiaArguments

        Catch ex As Exception
            ' Shows the message as the headline and the stack trace under Details. After Exit
            ' Function the return value is still Nothing.
            CdMsgBox.ShowMsg(ex.Message, "Fehlermeldung", ex.Message & vbCrLf & vbCrLf & ex.StackTrace, "Details", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.None)
            Exit Function
        End Try

    End Function

    Function GenerateDefaultFileName(FirmenNr As String, Modus As String) As String
        ' Pattern EX_Pelsaria_<Modus>_<FirmenNr>_yyyyMMddHHmmss.csv. The timestamp is only
        ' precise to the second, so two calls within the same second produce the same name.
        GenerateDefaultFileName = "EX_Pelsaria_" & Modus & "_" & FirmenNr & "_" & Date.Now.ToString("yyyyMMddHHmmss") & ".csv"
    End Function

    ' ----------------------------------------------------------
    ' // UTILS
    ' ----------------------------------------------------------
    Sub ResultToMsgBox(presult As AlvaRiaResult)
        Select Case presult.TypeOfError
            Case AlvaRiaResult.enumTypeOfError.CommonInfo
                CdMsgBox.ShowMsg(presult.Error.Message, "Info", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None)
            Case AlvaRiaResult.enumTypeOfError.Precheck
                CdMsgBox.ShowMsg(presult.Error.Message, "Hinweis", presult.Error.Message, "Details", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.None)
            Case AlvaRiaResult.enumTypeOfError.Fatal
                CdMsgBox.ShowErr(presult.Error, "", MessageBoxButton.OK)
        End Select

    End Sub


    ' -- PROPERTIES --
    ' ---*---*---*---*---*---*

    Public ReadOnly Property Kostenstelle1KeyValuePair As List(Of KeyValuePair(Of String, String))
        Get
            Return _kostenstelle1KeyValuePair
        End Get
    End Property

    Public Property PelsariaArguments As AlvaRiaArguments
        Get
            Return _pelsariaArguments
        End Get
        Set(value As AlvaRiaArguments)
            _pelsariaArguments = value
            OnPropertyChanged(NameOf(PelsariaArguments))
        End Set
    End Property

    Public ReadOnly Property Kostenstelle2KeyValuePair As List(Of KeyValuePair(Of String, String))
        Get
            Return _kostenstelle2KeyValuePair
        End Get
    End Property

    Public Property PelsariaCSVRow As ObjectModel.ObservableCollection(Of Global.Classes.PelsariaCSVRow)
        Get
            Return _pelsariaCSVRow
        End Get
        Set(value As ObjectModel.ObservableCollection(Of Global.Classes.PelsariaCSVRow))
            ' The setter raises no PropertyChanged. The import method only adds to and clears the
            ' existing collection, and ObservableCollection reports those changes itself.
            _pelsariaCSVRow = value
        End Set
    End Property

    ''' <summary>
    ''' Progress is stored on AlvaRiaModel, not in this instance, so the getter and
    ''' setter pass straight through to it.
    ''' </summary>
    Public Property Progress As ProgressViewModel
        Get
            Return AlvaRiaModel.Progress
        End Get
        Set(value As ProgressViewModel)
            ' Replaces the ProgressViewModel held by AlvaRiaModel for every reader, but the change
            ' notification is raised only on this instance.
            AlvaRiaModel.Progress = value
            OnPropertyChanged(NameOf(Progress))
        End Set
    End Property

    Public Property ImportGridVisibility As Visibility
        Get
            Return _importGridVisibility
        End Get
        Set(value As Visibility)
            _importGridVisibility = value
            OnPropertyChanged(NameOf(ImportGridVisibility))
        End Set
    End Property

    Public Property ExportGridVisibility As Visibility
        Get
            Return _exportGridVisibility
        End Get
        Set(value As Visibility)
            _exportGridVisibility = value
            OnPropertyChanged(NameOf(ExportGridVisibility))
        End Set
    End Property

    Public Property TitleTextBlock As String
        Get
            Return _titleTextBlock
        End Get
        Set(value As String)
            _titleTextBlock = value
            OnPropertyChanged(NameOf(TitleTextBlock))
        End Set
    End Property

    Public Property GridComboboxKostenstelle1 As Visibility
        Get
            Return _gridComboboxKostenstelle1
        End Get
        Set(value As Visibility)
            _gridComboboxKostenstelle1 = value
            OnPropertyChanged(NameOf(GridComboboxKostenstelle1))
        End Set
    End Property

    Public Property GridComboboxKostenstelle2 As Visibility
        Get
            Return _gridComboboxKostenstelle2
        End Get
        Set(value As Visibility)
            _gridComboboxKostenstelle2 = value
            OnPropertyChanged(NameOf(GridComboboxKostenstelle2))
        End Set
    End Property


    Public Property FilepathGrid1 As Visibility
        Get
            Return _filepathGrid1
        End Get
        Set(value As Visibility)
            _filepathGrid1 = value
            OnPropertyChanged(NameOf(FilepathGrid1))
        End Set
    End Property

    Public Property ImportExportButtonText As String

        Get
            Return _importExportButtonText
        End Get

        Set(value As String)
            _importExportButtonText = value
            OnPropertyChanged(NameOf(ImportExportButtonText))
        End Set
    End Property

    Public Property NotLoading As Boolean
        Get
            Return _notloading
        End Get
        Set(value As Boolean)
            _notloading = value
            OnPropertyChanged(NameOf(NotLoading))
        End Set
    End Property

    ''' <summary>
    ''' Checks the target folder, runs the export in the background, and re-enables the UI
    ''' afterwards. A failed preflight returns before any background work.
    ''' </summary>
    Public Async Function ExecuteExportAsync() As Task
        NotLoading = False

        If Not preflightCheck() Then
            ' Has to be restored here because NotLoading was already set to False above.
            NotLoading = True
            Exit Function
        End If
        ' Starts with no error so that a run returning no error skips the reporting below.
        Dim bResult = New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.CommonInfo)
        Await Task.Run(Sub() bResult = AlvaRiaModel.ExecuteImportExport(PelsariaArguments))
        NotLoading = True
        If Not IsNothing(bResult.Error) Then
            ResultToMsgBox(bResult)
            ' Informational results leave the progress display as it is. Any other category resets
            ' the message and step to the initial state that initWindow sets.
            If bResult.TypeOfError <> AlvaRiaResult.enumTypeOfError.CommonInfo Then
                Progress.ProgressMsg1 = "Warte auf Start"
                Progress.CurrentStep = 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs the two import phases in turn. An empty grid means the file still has to be read, and a
    ''' filled grid means the selected rows are to be imported.
    ''' </summary>
    Public Async Function ExecuteImportAsync() As Task
        Dim bResult = New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.CommonInfo)
        NotLoading = False
        ' When the grid is empty, the same ExecuteImportExport call runs with
        ' AlvaRiaModel.BuchungenImport as its output, which fills the grid.
        If PelsariaCSVRow.Count = 0 Then
            Await Task.Run(Sub() bResult = AlvaRiaModel.ExecuteImportExport(PelsariaArguments))
            NotLoading = True
            If Not IsNothing(bResult.Error) Then
                ResultToMsgBox(bResult)
            Else
                Dim BuchungenImportList = AlvaRiaModel.BuchungenImport
                For Each row In BuchungenImportList
                    ' Every row starts selected, so the second click imports all rows unless the
                    ' user deselects some.
                    row("Selected") = True
                    Dim CsvRowViewModel = New Global.Classes.PelsariaCSVRow(row, True)
                    PelsariaCSVRow.Add(CsvRowViewModel)
                Next

                ' If the file yielded no rows, the button keeps "Datei einlesen" and the next
                ' click reads the file again.
                If PelsariaCSVRow.Count > 0 Then ImportExportButtonText = "Importieren"
            End If
        Else
            'Nur ausgewählte? oder (bezahlte?)
            CType(AlvaRiaModel.BuchungenImport, List(Of Dictionary(Of String, Object))).Clear()
            ' Rebuilds AlvaRiaModel.BuchungenImport from only the selected rows. Both casts
            ' require BuchungenImport to be a List and each row's CSVRowData to be a Dictionary(Of
            ' String, Object).
            For Each PelsariaCSVRowItem In PelsariaCSVRow
                If PelsariaCSVRowItem.Selected Then CType(AlvaRiaModel.BuchungenImport, List(Of Dictionary(Of String, Object))).Add(CType(PelsariaCSVRowItem.CSVRowData, Dictionary(Of String, Object)))
            Next

            ' Runs with the same arguments as the read phase, now with the narrowed
            ' BuchungenImport.
            Await Task.Run(Sub() bResult = AlvaRiaModel.ExecuteImportExport(PelsariaArguments))
            NotLoading = True

            If Not IsNothing(bResult.Error) Then
                ResultToMsgBox(bResult)
                ' An informational result keeps the grid so the user can adjust the selection and
                ' retry. Any other error returns the window to the file-reading step.
                If bResult.TypeOfError <> AlvaRiaResult.enumTypeOfError.CommonInfo Then
                    ImportExportButtonText = "Datei einlesen"
                    PelsariaCSVRow.Clear()
                End If
            Else
                ' A run without an error clears the grid and resets the button, so the next click
                ' reads a file again.
                ImportExportButtonText = "Datei einlesen"
                PelsariaCSVRow.Clear()
            End If
        End If
    End Function

End Class
