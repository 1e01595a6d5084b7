' Drives a batch import of scanned PDF files into an archive, either through the
' IDokumentenmanagement service or by moving them into folders and adding activity records in the
' database. GetAppSettings locates the VelvelorDir folder through its calsavex.ini, configures
' DataAccess from that file, and loads the companies; ArchivKategorienEinlesen then loads the
' categories the import can target. UebertragenAsync checks the folders and selections and runs
' Uebertragen on a background task. Uebertragen reads barcodes from the first page image of each
' PDF and uses FindMatchingBarcode to pick one that names a known category and project. It records
' one DokumentInfoViewModel per file, and Progress is updated as each file is processed.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports LIC_Check_Interfaces
Imports Classes.BarcodeReader
Imports Classes.Entities
Imports Classes.Repositories
Imports Dokumentenmanagement.API

Namespace ViewModels
    Public Class MainWindowViewModel
        Inherits PropertyChangedBase

#Region "Constructors"

        ''' <summary>
        ''' Leaves DA, UserSettings and BarcodeReaders as Nothing, so GetAppSettings, SaveSettings,
        ''' ArchivKategorienEinlesen and the transfer cannot run on an instance built this way.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The three dependencies are only set here; their properties are read-only, so they cannot
        ''' be replaced after construction.
        ''' </summary>
        Public Sub New(pDA As DataAccess, pUserSettings As ISettings, plisBarcodeReaders As List(Of IBarcodeReader))

            _DA = pDA
            _UserSettings = pUserSettings
            _BarcodeReaders = plisBarcodeReaders

        End Sub

#End Region ' Constructors

#Region "Properties"

        Public Const ArchivKategorienPropertyName As String = "ArchivKategorien"

        ''' <summary>
        ''' Starts as an empty collection rather than Nothing, so the Count check in
        ''' UebertragenAsync works before ArchivKategorienEinlesen has run.
        ''' </summary>
        Private _ArchivKategorien As ObservableCollection(Of ArchivKategorieViewModel) = New ObservableCollection(Of ArchivKategorieViewModel)

        Public Property ArchivKategorien As ObservableCollection(Of ArchivKategorieViewModel)
            Get
                Return Me._ArchivKategorien
            End Get
            Set(ByVal value As ObservableCollection(Of ArchivKategorieViewModel))
                Me._ArchivKategorien = value
                OnPropertyChanged(ArchivKategorienPropertyName)
            End Set
        End Property


        Public Const BarcodeReadersPropertyName As String = "BarcodeReaders"

        ''' <summary>
        ''' Readers are consulted in list order during the transfer, and the first reader whose
        ''' barcodes yield a match ends the search for that file.
        ''' </summary>
        Private _BarcodeReaders As List(Of IBarcodeReader)

        Public ReadOnly Property BarcodeReaders As List(Of IBarcodeReader)
            Get
                Return Me._BarcodeReaders
            End Get
        End Property


        Public Const DAPropertyName As String = "DA"

        Private _DA As DataAccess

        Public ReadOnly Property DA As DataAccess
            Get
                Return Me._DA
            End Get
        End Property


        Public Const DocumentsDirPropertyName As String = "DocumentsDir"

        Private _DocumentsDir As String = ""

        Public Property DocumentsDir As String
            Get
                Return Me._DocumentsDir
            End Get
            Set(ByVal value As String)
                ' Nothing becomes "" and every trailing backslash is removed, so "C:\Scan\\" is
                ' stored as "C:\Scan"; a later "\" & name concatenation then gives exactly one
                ' separator. A root such as "C:\" becomes "C:".
                Dim strValue As String = If(value, "").TrimEnd("\"c)
                ' The change notification is raised only when the trimmed value actually differs,
                ' so assigning "C:\Docs\" while "C:\Docs" is stored is silent.
                If Not String.Equals(strValue, Me._DocumentsDir) Then
                    Me._DocumentsDir = strValue
                    OnPropertyChanged(DocumentsDirPropertyName)
                End If
            End Set
        End Property


        Public Const DokuManPropertyName As String = "DokuMan"

        Private _DokuMan As IDokumentenmanagement

        Public Property DokuMan As IDokumentenmanagement
            Get
                Return Me._DokuMan
            End Get
            Set(ByVal value As IDokumentenmanagement)
                Me._DokuMan = value
                OnPropertyChanged(DokuManPropertyName)
            End Set
        End Property


        Public Const DokumentInfosPropertyName As String = "DokumentInfos"

        ''' <summary>
        ''' Cleared at the start of each transfer and filled with one entry per processed PDF,
        ''' whether that file was transferred or not.
        ''' </summary>
        Private _DokumentInfos As ObservableCollection(Of DokumentInfoViewModel) = New ObservableCollection(Of DokumentInfoViewModel)

        Public Property DokumentInfos As ObservableCollection(Of DokumentInfoViewModel)
            Get
                Return Me._DokumentInfos
            End Get
            Set(ByVal value As ObservableCollection(Of DokumentInfoViewModel))
                Me._DokumentInfos = value
                OnPropertyChanged(DokumentInfosPropertyName)
            End Set
        End Property


        Public Const FirmenPropertyName As String = "Firmen"

        Private _Firmen As ObservableCollection(Of FirmaViewModel) = New ObservableCollection(Of FirmaViewModel)

        Public Property Firmen As ObservableCollection(Of FirmaViewModel)
            Get
                Return Me._Firmen
            End Get
            Set(ByVal value As ObservableCollection(Of FirmaViewModel))
                Me._Firmen = value
                OnPropertyChanged(FirmenPropertyName)
            End Set
        End Property


        Public Const IsBusyPropertyName As String = "IsBusy"

        ''' <summary>
        ''' Set by UebertragenAsync around the background transfer and always reset in its Finally
        ''' block.
        ''' </summary>
        Private _IsBusy As Boolean

        Public Property IsBusy As Boolean
            Get
                Return Me._IsBusy
            End Get
            Set(ByVal value As Boolean)
                Me._IsBusy = value
                OnPropertyChanged(IsBusyPropertyName)
            End Set
        End Property


        Public Const LizenzierungPropertyName As String = "Lizenzierung"

        Private _Lizenzierung As ILizenzierung

        Public Property Lizenzierung As ILizenzierung
            Get
                Return Me._Lizenzierung
            End Get
            Set(ByVal value As ILizenzierung)
                Me._Lizenzierung = value
                OnPropertyChanged(LizenzierungPropertyName)
            End Set
        End Property


        Public Const ProgressPropertyName As String = "Progress"

        ''' <summary>
        ''' Uebertragen writes its two messages and step counters here for each file and zeroes them
        ''' after the last file.
        ''' </summary>
        Private _Progress As ProgressViewModel = New ProgressViewModel()

        Public Property Progress As ProgressViewModel
            Get
                Return Me._Progress
            End Get
            Set(ByVal value As ProgressViewModel)
                Me._Progress = value
                OnPropertyChanged(ProgressPropertyName)
            End Set
        End Property


        Public Const ScanDirPropertyName As String = "ScanDir"

        Private _ScanDir As String = ""

        Public Property ScanDir As String
            Get
                Return Me._ScanDir
            End Get
            Set(ByVal value As String)
                ' Same normalisation as DocumentsDir: Nothing becomes "", trailing backslashes are
                ' removed, and notification is raised only on a real change.
                Dim strValue As String = If(value, "").TrimEnd("\"c)
                If Not String.Equals(strValue, Me._ScanDir) Then
                    Me._ScanDir = strValue
                    OnPropertyChanged(ScanDirPropertyName)
                End If
            End Set
        End Property


        Public Const SelArchivKategoriePropertyName As String = "SelArchivKategorie"

        Private _SelArchivKategorie As ArchivKategorieViewModel

        Public Property SelArchivKategorie As ArchivKategorieViewModel
            Get
                Return Me._SelArchivKategorie
            End Get
            Set(ByVal value As ArchivKategorieViewModel)
                ' Nothing means no matching category; ArchivKategorienEinlesen sets this after
                ' restoring the saved name, and SaveSettings stores its Bezeichnung.
                Me._SelArchivKategorie = value
                OnPropertyChanged(SelArchivKategoriePropertyName)
            End Set
        End Property


        Public Const SelFirmaPropertyName As String = "SelFirma"

        Private _SelFirma As FirmaViewModel

        Public Property SelFirma As FirmaViewModel
            Get
                Return Me._SelFirma
            End Get
            Set(ByVal value As FirmaViewModel)
                ' Selecting a company also changes which company number DataAccess uses, so the
                ' company number passed to document storage and used in target file names follows
                ' this selection.
                Me._SelFirma = value
                ' With no company selected, DA.FirmenNr becomes 0. Because DA itself is mutated, a
                ' change notification for DA is raised as well, so bindings that read DA refresh.
                If Not IsNothing(Me._DA) Then Me._DA.FirmenNr = If(Not IsNothing(Me._SelFirma), Me._SelFirma.RecordNr, 0)
                OnPropertyChanged(SelFirmaPropertyName)
                OnPropertyChanged(DAPropertyName)
            End Set
        End Property


        Public Const SettingsValidPropertyName As String = "SettingsValid"

        ''' <summary>
        ''' Becomes True only when GetAppSettings reaches its end; its early exits leave the
        ''' previous value untouched.
        ''' </summary>
        Private _SettingsValid As Boolean = False

        Public Property SettingsValid As Boolean
            Get
                Return Me._SettingsValid
            End Get
            Set(ByVal value As Boolean)
                Me._SettingsValid = value
                OnPropertyChanged(SettingsValidPropertyName)
            End Set
        End Property


        Public Const UserSettingsPropertyName As String = "UserSettings"

        Private _UserSettings As ISettings

        Public ReadOnly Property UserSettings As ISettings
            Get
                Return Me._UserSettings
            End Get
        End Property


        Public Const VelvelorDirPropertyName As String = "VelvelorDir"

        Private _VelvelorDir As String = ""

        Public Property VelvelorDir As String
            Get
                Return Me._VelvelorDir
            End Get
            Set(ByVal value As String)
                ' Same normalisation as the other folder properties. GetAppSettings later joins
                ' "calsavex.ini", "Daten" and "Dokumente" to the trimmed value with Path.Combine.
                Dim strValue As String = If(value, "").TrimEnd("\"c)
                If Not String.Equals(strValue, Me._VelvelorDir) Then
                    Me._VelvelorDir = strValue
                    OnPropertyChanged(VelvelorDirPropertyName)
                End If
            End Set
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Returns False after showing an error dialog, or True once ArchivKategorien is replaced.
        ''' Lizenzierung must be set before the call, and DokuMan as well when the WinArchivDMS
        ''' module is active; otherwise the resulting exception is caught and shown.
        ''' </summary>
        Public Function ArchivKategorienEinlesen() As Boolean

            Try
                Dim lisKategorien As List(Of ArchivKategorie) = Nothing
                If Me.Lizenzierung.IstModulAktiviert(LIC_Check_Interfaces.EnumMandantenModule.WinArchivDMS) Then
                    ' Kategorien via Dokumentenmanagement einlesen
                    lisKategorien = New List(Of ArchivKategorie)
                    ' With the WinArchivDMS module active, the service reports failures through
                    ' LastError rather than by throwing, so LastError is checked before the
                    ' returned list is used.
                    Dim lisApiKategorien As List(Of Kategorie) = Me.DokuMan.GetAlleKategorien()
                    If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
                        Dim strErrMsg As String = "Fehler beim Laden der WinArchivDMS-Kategorien aus der Datenbank"
                        Classes.DialogService.Instance.ShowMsg(strErrMsg, "Fehlermeldung", strErrMsg & vbNewLine & vbNewLine & Me.DokuMan.LastError, "Details", Common.VB.Interfaces.MsgButton.OK, Common.VB.Interfaces.MsgImage.Error, MsgResult.None)
                        Return False
                    End If
                    For Each apiKat As Kategorie In lisApiKategorien
                        ' Categories flagged NurTextErlaubt are left out, so a barcode naming one
                        ' of them is later reported as an unknown category. KategorieID is copied
                        ' into KategorieNr, which FindMatchingBarcode compares with characters 2
                        ' to 4 of a barcode.
                        If Not apiKat.NurTextErlaubt Then
                            Dim kat As New ArchivKategorie() With {
                                .Bezeichnung = apiKat.Bezeichnung,
                                .KategorieNr = apiKat.KategorieID
                            }
                            lisKategorien.Add(kat)
                        End If
                    Next

                Else
                    ' Kategorien via DB einlesen
                    Dim strErrMsg As String = ""
                    ' The repository signals failure through strErrMsg instead of an exception.
                    lisKategorien = New ArchivKategorieRepository(Me.DA).GetList(strErrMsg)
                    ' Only categories with a Dateiordner are kept, because the non-DMS transfer
                    ' builds each target folder from DocumentsDir, the project subfolder and this
                    ' Dateiordner.
                    lisKategorien = lisKategorien.Where(Function(k) Not String.IsNullOrEmpty(k.Dateiordner)).ToList()
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        Dim strFullErrMsg As String = "Fehler beim Laden der WinArchiv-Kategorien aus der Datenbank"
                        Classes.DialogService.Instance.ShowMsg(strFullErrMsg, "Fehlermeldung", strFullErrMsg & vbNewLine & vbNewLine & strErrMsg, "Details", Common.VB.Interfaces.MsgButton.OK, Common.VB.Interfaces.MsgImage.Error, MsgResult.None)
                        Return False
                    End If
                End If

                ' Replaces the whole collection rather than refilling it, so the setter raises one
                ' change notification for the new list.
                Me.ArchivKategorien = New ObservableCollection(Of ArchivKategorieViewModel)(lisKategorien.Select(Function(k) New ArchivKategorieViewModel(k)))

                ' The stored value is the category's Bezeichnung, as written by SaveSettings; a
                ' missing setting becomes "".
                Dim strArchivKategorie As String = CStr(If(Me.UserSettings.ReadSetting("", "ArchivKategorie", GetType(String)), ""))
                ' Matching ignores case. If the saved name no longer exists, for example after a
                ' category was renamed, SelArchivKategorie becomes Nothing.
                Me.SelArchivKategorie = Me.ArchivKategorien.FirstOrDefault(Function(vm) String.Equals(vm.Bezeichnung, strArchivKategorie, StringComparison.InvariantCultureIgnoreCase))

                Return True
            Catch ex As Exception
                Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
                Return False
            End Try

        End Function

        Public Sub Einstellungen()
            Try
                ' SaveSettings must run before GetAppSettings. GetAppSettings reloads the folder
                ' paths and the company number from UserSettings, so without the save the values
                ' just edited in the dialog would be replaced by the previously stored ones.
                Classes.DialogService.Instance.ShowDlgEinstellungen(Me)
                SaveSettings()
                GetAppSettings()
            Catch ex As Exception
                Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first barcode that passes three filters in turn: the format pattern, a known
        ''' category number and a known project key. Otherwise it returns String.Empty and sets
        ''' prefstrErrMsg to the reason from the first filter that removed every remaining barcode.
        ''' </summary>
        Private Function FindMatchingBarcode(plisBarcodes As List(Of String), plisKategorien As List(Of ArchivKategorie), plisPrjNr As List(Of String), ByRef prefstrErrMsg As String) As String

            prefstrErrMsg = ""
            ' An empty input list yields "Keine Barcodes erkannt". This happens when a reader
            ' found nothing on the page.
            If plisBarcodes.Count = 0 Then
                prefstrErrMsg = "Keine Barcodes erkannt"
                Return String.Empty
            End If

            ' A barcode must start with P or R, then E or I, then two digits, and have at least
            ' one more character. "PE12345" passes; "PE12" does not, because nothing follows the
            ' digits.
            Dim rgx As New Regex("^[PR][EI]\d\d.+")
            Dim lisValidBarcodes As List(Of String) = plisBarcodes.Where(Function(strB) rgx.IsMatch(strB)).ToList()
            If lisValidBarcodes.Count = 0 Then
                prefstrErrMsg = "Keinen passenden Barcode gefunden"
                Return String.Empty
            End If

            ' Mid(strB, 2, 3) takes characters 2 to 4. For "RI07A100" that is "I07", which must
            ' equal some category's KategorieNr.
            lisValidBarcodes = lisValidBarcodes.Where(Function(strB) plisKategorien.Any(Function(k) k.KategorieNr = Mid(strB, 2, 3))).ToList()
            If lisValidBarcodes.Count = 0 Then
                ' Singular or plural wording depends on how many barcodes were passed in, not on
                ' how many survived the earlier filter.
                If plisBarcodes.Count > 1 Then
                    prefstrErrMsg = "Die Barcodes enthalten unbekannte Kategorie-Nummern"
                Else
                    prefstrErrMsg = "Der Barcode enthält eine unbekannte Kategorie-Nummer"
                End If
                Return String.Empty
            End If

            ' The project key is the first letter plus everything from character 5 onward.
            ' "RI07A100" gives "RA100", which must appear in the list built in Uebertragen as "R"
            ' & RepNr; a P barcode is checked against "P" & PrjNr.
            lisValidBarcodes = lisValidBarcodes.Where(Function(strB) plisPrjNr.Contains(Left(strB, 1) & Mid(strB, 5))).ToList()
            If lisValidBarcodes.Count = 0 Then
                If plisBarcodes.Count > 1 Then
                    prefstrErrMsg = "Die Barcodes enthalten unbekannte Projekt-Nummern"
                Else
                    prefstrErrMsg = "Der Barcode enthält eine unbekannte Projekt-Nummer"
                End If
                Return String.Empty
            End If

            ' If several barcodes pass all filters, the earlier one in the reader's output wins.
            Return lisValidBarcodes.First

        End Function

        ''' <summary>
        ''' Loads all persisted settings, configures DataAccess and loads the companies, in that
        ''' order. The company query needs the connection data from calsavex.ini, and SelFirma can
        ''' only be restored once Firmen is filled.
        ''' </summary>
        Public Sub GetAppSettings()

            Try
                ' The Velvelor folder is taken from the settings, then from the 32-bit registry
                ' view, then from a folder dialog. A folder counts only if it contains calsavex.ini.
                VelvelorDir = CStr(If(Me.UserSettings.ReadSetting("", Me.VelvelorDirPropertyName, GetType(String)), ""))
                ' The settings value is accepted only when calsavex.ini exists directly in that
                ' folder; otherwise the registry and then the folder dialog are tried.
                If String.IsNullOrEmpty(VelvelorDir) OrElse Not File.Exists(Path.Combine(VelvelorDir, "calsavex.ini")) Then
                    VelvelorDir = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                    If String.IsNullOrEmpty(VelvelorDir) OrElse Not File.Exists(Path.Combine(VelvelorDir, "calsavex.ini")) Then
                        VelvelorDir = PathHelper.OpenFolderBrowser("C:\Codex\Programme", False, "Velvelor wurde nicht gefunden." & vbNewLine & "Bitte wählen Sie den Velvelor-Ordner aus.")
                        ' An empty result means the dialog produced no folder. The method then
                        ' ends with SettingsValid unchanged and DataAccess not configured.
                        If String.IsNullOrEmpty(VelvelorDir) Then Exit Sub
                        If Not File.Exists(Path.Combine(VelvelorDir, "calsavex.ini")) Then
                            MessageBox.Show("Fehler: Ungültiger Velvelor-Pfad." & vbNewLine & "Die folgende Datei wurde nicht gefunden:" & vbNewLine & Path.Combine(VelvelorDir, "calsavex.ini"), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Sub
                        End If
                    End If
                End If

                ' The documents folder falls back first to SQLDokuPath in calsavex.ini, then to the
                ' "Dokumente" subfolder of Velvelor.
                Me.DocumentsDir = CStr(If(Me.UserSettings.ReadSetting("", DocumentsDirPropertyName, GetType(String)), ""))
                ' A DocumentsDir stored in the settings is used as is, even if that folder does
                ' not exist; UebertragenAsync checks for it before a transfer.
                If String.IsNullOrEmpty(Me.DocumentsDir) Then
                    Me.DocumentsDir = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", Path.Combine(VelvelorDir, "calsavex.ini"))
                    If String.IsNullOrEmpty(Me.DocumentsDir) Then
                        Me.DocumentsDir = Path.Combine(VelvelorDir, "Dokumente")
                    End If
                End If

                ' No fallback is applied to ScanDir; an empty value is caught by the
                ' Directory.Exists check in UebertragenAsync.
                Me.ScanDir = CStr(If(Me.UserSettings.ReadSetting("", Me.ScanDirPropertyName, GetType(String)), ""))

                With Me.DA
                    ' This FirmenNr is provisional: setting SelFirma further down writes
                    ' DA.FirmenNr again, and it becomes 0 if the stored number matches no loaded
                    ' company.
                    .FirmenNr = CInt(If(Me.UserSettings.ReadSetting("", "FirmenNr", GetType(Integer)), 0))
                    .DatabasePath = Path.Combine(VelvelorDir, "Daten")
                    ' Server, user and password are all read from section "Version" of the same
                    ' calsavex.ini that validated VelvelorDir; a missing key yields "".
                    .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", Path.Combine(VelvelorDir, "calsavex.ini"))
                    .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", Path.Combine(VelvelorDir, "calsavex.ini"))
                    .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", Path.Combine(VelvelorDir, "calsavex.ini"))
                    ' Without an SQL server entry in calsavex.ini, the Access database under
                    ' Velvelor\Daten is used.
                    .DBType = If(String.IsNullOrEmpty(.Server), Common.VB.Classes.DataAccess.EnumDBType.Access, Common.VB.Classes.DataAccess.EnumDBType.SQLServer)
                End With

                Dim strErrMsg As String = ""
                ' The repository reports failure through strErrMsg; on failure Firmen keeps its
                ' previous contents and SettingsValid is not set.
                Dim lisFirmen As List(Of Firma) = New FirmaRepository(Me.DA).GetList(strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strFullErrMsg As String = "Fehler beim Laden der Firmen aus der Datenbank"
                    Classes.DialogService.Instance.ShowMsg(strFullErrMsg, "Fehlermeldung", strFullErrMsg & vbNewLine & vbNewLine & strErrMsg, "Details", Common.VB.Interfaces.MsgButton.OK, Common.VB.Interfaces.MsgImage.Error, MsgResult.None)
                    Exit Sub
                End If
                Me.Firmen = New ObservableCollection(Of FirmaViewModel)(lisFirmen.Select(Function(k) New FirmaViewModel(k)))

                ' The company number is read from the settings a second time because it is needed
                ' here to pick the FirmaViewModel whose RecordNr matches. Nothing is selected when
                ' no company matches.
                Dim intFirmenNr As Integer = CInt(If(Me.UserSettings.ReadSetting("", "FirmenNr", GetType(Integer)), 0))
                Me.SelFirma = Me.Firmen.FirstOrDefault(Function(vm) vm.RecordNr = intFirmenNr)

                ' Reached only when the folder, the DataAccess configuration and the company list
                ' all succeeded.
                Me.SettingsValid = True

            Catch ex As Exception
                Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Sub

        ''' <summary>
        ''' Persists the five user choices under the keys that GetAppSettings and
        ''' ArchivKategorienEinlesen read back. Any failure is shown in a dialog and is not
        ''' rethrown.
        ''' </summary>
        Public Sub SaveSettings()

            Try
                ' The category is stored by Bezeichnung rather than by number, and an empty string
                ' is stored when nothing is selected. This is why it is restored by a
                ' case-insensitive name match.
                Me.UserSettings.WriteSetting("", "ArchivKategorie", If(Not IsNothing(Me.SelArchivKategorie), Me.SelArchivKategorie.Bezeichnung, ""))
                Me.UserSettings.WriteSetting("", DocumentsDirPropertyName, Me.DocumentsDir)
                Me.UserSettings.WriteSetting("", "FirmenNr", If(Not IsNothing(Me.SelFirma), Me.SelFirma.RecordNr, 0))
                Me.UserSettings.WriteSetting("", ScanDirPropertyName, Me.ScanDir)
                Me.UserSettings.WriteSetting("", VelvelorDirPropertyName, Me.VelvelorDir)


            Catch ex As Exception
                Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Sub

        ''' <summary>
        ''' Runs on a worker task started by UebertragenAsync and does not catch exceptions. A
        ''' database error or a failed file operation stops the whole run, and files already handled
        ''' keep their result in DokumentInfos.
        ''' </summary>
        Private Sub Uebertragen()

            Dim strErrMsg As String = ""

            Me.Progress.ProgressMsg1 = "Initialisierungs-Arbeiten..."
            Me.DokumentInfos.Clear()

            Me.Progress.ProgressMsg2 = "Kategorie-Daten einlesen"
            ' The categories are copied into a plain list once, so every file is checked against
            ' the same set even if ArchivKategorien changes during the run.
            Dim lisArchivKategorien As List(Of ArchivKategorie) = Me.ArchivKategorien.Select(Function(vm) vm.Model).ToList()

            Me.Progress.ProgressMsg2 = "Projekt-Daten einlesen"
            Dim lisPrjNr As New List(Of String)
            ' Project and repair numbers come from two databases chosen by Vormaske.GetDBName.
            ' Each number is prefixed with "P" or "R" so the list can be compared directly with
            ' the keys FindMatchingBarcode builds from a barcode.
            Dim strSql As String = "select RecordNr, PrjNr from " & Me.DA.GetTableName(Vormaske.GetDBName(False), "Vormaske")
            Using ds As DataSet = Me.DA.DBSelectDS(Vormaske.GetDBName(False), strSql, Nothing)
                For Each row As DataRow In ds.Tables(0).Rows
                    lisPrjNr.Add("P" & Common.VB.Classes.DataAccess.CStr(row("PrjNr")))
                Next
            End Using

            Me.Progress.ProgressMsg2 = "Reparatur-Daten einlesen"
            strSql = "select RecordNr, RepNr from " & Me.DA.GetTableName(Vormaske.GetDBName(True), "Vormaske")
            Using ds As DataSet = Me.DA.DBSelectDS(Vormaske.GetDBName(True), strSql, Nothing)
                For Each row As DataRow In ds.Tables(0).Rows
                    lisPrjNr.Add("R" & Common.VB.Classes.DataAccess.CStr(row("RepNr")))
                Next
            End Using

            Me.Progress.ProgressMsg2 = "Temporäres Verzeichnis anlegen"
            Dim strTempDir As String = PathHelper.GetTempPath() & "\ScannedPages"
            ' Deleting and recreating the folder removes page images left over from a previous run
            ' before new ones are written.
            If Directory.Exists(strTempDir) Then Directory.Delete(strTempDir, True)
            Directory.CreateDirectory(strTempDir)

            Me.Progress.ProgressMsg2 = "Scanner-Daten Verzeichnis einlesen"
            ' Only *.pdf files directly in ScanDir are processed; subfolders are not searched.
            Dim astrFileNames As String() = Directory.GetFiles(Me.ScanDir, "*.pdf")

            Me.Progress.CurrentStep = 0
            Me.Progress.StepsCount = astrFileNames.Count

            For Each strFileName As String In astrFileNames

                Me.Progress.ProgressMsg1 = Path.GetFileName(strFileName) & " bearbeiten..."
                Me.Progress.ProgressMsg2 = "Bild-Daten auslesen"
                ' Only the first image file returned by the converter is passed to the barcode
                ' readers, so a barcode appearing only on a later page is not considered.
                Dim strImageFileName As String = Classes.PdfToJpgConverter.Convert(strFileName, strTempDir, 1, 1, 300).First

                Me.Progress.ProgressMsg2 = "Barcodes einlesen"
                Dim strBarcode As String = ""
                Dim strErrMsgBarcode As String = ""
                Dim lisValidBarcodes As New List(Of String)
                Dim lisBarcodes As New List(Of String)
                ' Each reader's barcodes are judged on their own. The error message of every
                ' reader that found no match is kept, and all barcodes seen are collected for the
                ' status text. A match from any reader ends the loop.
                For Each reader As IBarcodeReader In BarcodeReaders
                    Dim lisTempBarcodes As List(Of String) = reader.ReadBarcodes(strImageFileName)
                    lisBarcodes.AddRange(lisTempBarcodes)
                    strBarcode = FindMatchingBarcode(lisTempBarcodes, lisArchivKategorien, lisPrjNr, strErrMsgBarcode)
                    If Not String.IsNullOrEmpty(strErrMsgBarcode) Then
                        lisValidBarcodes.Add(strErrMsgBarcode)
                    End If

                    If Not String.IsNullOrEmpty(strBarcode) Then Exit For
                Next

                ' Duplicates are removed because several readers often report the same barcode or
                ' the same reason.
                lisValidBarcodes = lisValidBarcodes.Distinct().ToList()
                lisBarcodes = lisBarcodes.Distinct().ToList()

                Me.Progress.ProgressMsg2 = "Projekt einlesen"
                Dim objVormaske As Vormaske = Nothing
                If Not String.IsNullOrEmpty(strBarcode) Then
                    objVormaske = New Vormaske()
                    ' For barcode "PE05K7" the key is "PK7": the project is not a repair, and "K7"
                    ' is the number loaded from the database.
                    Dim strPrjNr As String = Left(strBarcode, 1) & Mid(strBarcode, 5)
                    Dim isReparatur As Boolean = (Left(strPrjNr, 1) = "R")
                    objVormaske.ReadFromDB(Me.DA, isReparatur, Mid(strPrjNr, 2), strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        Throw New Exception("Fehler beim Laden des " & If(isReparatur, "Reparatur-", "") & "Projekts " & Mid(strPrjNr, 2) & " aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg)
                    End If
                End If

                Me.Progress.ProgressMsg2 = "Kategorie einlesen"
                Dim objKategorie As ArchivKategorie = Nothing
                If Not String.IsNullOrEmpty(strBarcode) Then
                    Dim strKategorieNr As String = Mid(strBarcode, 2, 3)
                    ' A category is normally found here, because FindMatchingBarcode already
                    ' required this category number to exist in the same list.
                    objKategorie = lisArchivKategorien.FirstOrDefault(Function(k) k.KategorieNr = strKategorieNr)
                End If

                Me.Progress.ProgressMsg2 = "Dokument-Infos zusammenstellen"
                Dim objDokumentInfo As New DokumentInfoViewModel() With {
                    .DokumentName = Path.GetFileName(strFileName)
                }
                ' Without both a project and a category, the file stays in ScanDir and only a
                ' status line is recorded.
                If IsNothing(objVormaske) Or IsNothing(objKategorie) Then
                    ' kein gültieger Barcode gefunden
                    Dim strErrMsgBarcodeRes As String
                    If lisValidBarcodes.Count > 0 Then
                        strErrMsgBarcodeRes = String.Join(" / ", lisValidBarcodes)
                    Else
                        strErrMsgBarcodeRes = "Die Datei enthält keinen passenden Barcode"
                    End If
                    ' Example result: "Keinen passenden Barcode gefunden. Erkannte Barcodes: 1234,
                    ' XY9"; a dash stands in when no reader found any barcode.
                    strErrMsgBarcodeRes &= $". Erkannte Barcodes: {If(lisBarcodes.Count = 0, "-", String.Join(", ", lisBarcodes))}"
                    objDokumentInfo.Uebertragungsstatus = $"Datei nicht übertragen. {strErrMsgBarcodeRes}"

                Else
                    ' Gültiger Barcode gefunden

                    objDokumentInfo.Kategorie = objKategorie.BezeichnungAnzeigeName
                    objDokumentInfo.IstReparatur = objVormaske.IstReparatur
                    objDokumentInfo.ProjektNr = objVormaske.Nr
                    objDokumentInfo.ProjektSuchbegriff = objVormaske.Suchbegriff

                    If Me.Lizenzierung.IstModulAktiviert(LIC_Check_Interfaces.EnumMandantenModule.WinArchivDMS) Then
                        Me.Progress.ProgressMsg2 = "Datei übertragen"

                        ' In this branch DokumentPfad is only a display text made of the category
                        ' name and the project search term, not a file system path.
                        objDokumentInfo.DokumentPfad = objKategorie.Bezeichnung & " " & objVormaske.Suchbegriff
                        ' The document is tagged with the current company, the category, and "R"
                        ' or "P" plus the project number. The customer number is placed in the
                        ' position for customers or for prospects depending on the project's
                        ' address type.
                        Me.DokuMan.DokumentHinzufuegen(
                                 DA.FirmenNr, strFileName,
                                 objKategorie.KategorieNr, objKategorie.Bezeichnung, objVormaske.Suchbegriff,
                                 "", (If(objVormaske.IstReparatur, "R", "P")) & objVormaske.Nr,
                                 If(objVormaske.AdressArt = Adresse.EnumAdressArt.Kunde, objVormaske.KundenNr, ""),
                                 "", "", If(objVormaske.AdressArt = Adresse.EnumAdressArt.Interessent, objVormaske.KundenNr, ""),
                                 "", "",
                                 "WinBarcode",
                                 File.GetLastAccessTime(strFileName),
                                 Path.GetFileName(strFileName), "", "", "", "")

                        ' On a service error the source PDF is left in ScanDir and the error is
                        ' logged. The status shows a shortened message with all line breaks turned
                        ' into spaces, so it fits on one line.
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            Logging.Logger.WriteEntry("Fehler beim Speichern des Dokuments " & Path.GetFileName(strFileName) & " in WinArchivDMS" & vbNewLine & vbNewLine &
                                                      DokuMan.LastError, TraceEventType.Error, "")
                            objDokumentInfo.Uebertragungsstatus = "Fehler beim Speichern des Dokuments in WinArchivDMS: " & ErrorHelper.TruncateErrMsg(DokuMan.LastError).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " ")
                        Else
                            objDokumentInfo.Uebertragungsstatus = "Datei übertragen."
                            ' The source file is deleted only after the service reported no error,
                            ' because the service keeps its own copy.
                            File.Delete(strFileName)
                        End If

                    Else
                        ' Target folder = DocumentsDir \ project subfolder \ category Dateiordner;
                        ' the Dateiordner is never empty, because ArchivKategorienEinlesen keeps
                        ' only categories that have one.
                        Dim strDokumentPfad = Me.DocumentsDir & "\" & objVormaske.GetDokuPathSubDir & "\"
                        strDokumentPfad &= objKategorie.Dateiordner
                        objDokumentInfo.DokumentPfad = strDokumentPfad

                        Me.Progress.ProgressMsg2 = "Dateiname bestimmen"
                        ' The company number is padded to three digits, so for FirmenNr 7 and
                        ' "scan.pdf" the name becomes "007_scan.pdf"; the path from
                        ' CreateUniqueFilePath is the one used for the move and for the displayed
                        ' name.
                        Dim strTargetFilePath As String = objDokumentInfo.DokumentPfad & "\" & Me.DA.FirmenNr.ToString("000") & "_" & Path.GetFileName(strFileName)
                        strTargetFilePath = PathHelper.CreateUniqueFilePath(strTargetFilePath)
                        objDokumentInfo.DokumentName = Path.GetFileName(strTargetFilePath)

                        Me.Progress.ProgressMsg2 = "Zu Tätigkeiten hinzufügen"
                        If objKategorie.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                            ' Kategorie wird als Tätigkeit archiviert -> Ablage als Tätigkeit
                            Dim objAdresse As New Adresse()
                            ' The project's address is needed for the customer number, the address
                            ' kind and the postal address stored on the activity.
                            objAdresse.ReadFromDB(Me.DA, objVormaske.AdressArt, objVormaske.KundenNr, strErrMsg)
                            If Not String.IsNullOrEmpty(strErrMsg) Then
                                Throw New Exception("Fehler beim Laden der Projekt-Adress-Daten aus der Datenbank" & vbNewLine &
                                                    If(objVormaske.IstReparatur, "Rep.-Nr: R", "Prj.-Nr: P") & objVormaske.Nr & ", Adr.-Nr: " & objVormaske.HNr &
                                                    vbNewLine & vbNewLine & strErrMsg)
                            End If

                            Dim objTätigkeit As New Tätigkeit() With {
                                .KundenNr = objAdresse.KundenNr,
                                .KundenArt = objAdresse.AdressKuerzel,
                                .KundenAdr = objAdresse.GetAnschrift(False),
                                .Datum = Date.Now,
                                .Uhrzeit = Date.Now,
                                .Titel = String.Empty
                            }
                            ' For example, a project category whose Dateiordner begins "Preview\"
                            ' and which is not the Bestellung kind gets the title "Projekt-" &
                            ' BezeichnungAnzeigeName & " importiert".
                            If objKategorie.Dateiordner.StartsWith("Preview\") And (objKategorie.InterneKategorie <> ArchivKategorie.EnumInterneKategorie.Bestellung) Then
                                objTätigkeit.Titel &= If(objVormaske.IstReparatur, "Reparatur-", "Projekt-")
                            End If

                            objTätigkeit.Titel &= objKategorie.BezeichnungAnzeigeName & " importiert"


                            objTätigkeit.MachineName = "WinBarcode-Import"

                            If objVormaske.IstReparatur Then
                                objTätigkeit.ReparaturNr = objVormaske.Nr
                                objTätigkeit.ReparaturSuchwort = objVormaske.Suchbegriff
                            Else
                                objTätigkeit.ProjektNr = objVormaske.Nr
                                objTätigkeit.ProjektSuchwort = objVormaske.Suchbegriff
                            End If
                            objTätigkeit.Mitarbeiter = String.Empty
                            ' The activity points at the final target path, which is why the
                            ' unique file name is determined before the activity is inserted.
                            objTätigkeit.DateiName = strTargetFilePath

                            ' The activity is inserted before the file is moved, so a failed
                            ' insert throws and leaves the PDF in ScanDir.
                            Call New TätigkeitenRepository(Me.DA).Insert(objTätigkeit, strErrMsg)
                            If Not String.IsNullOrEmpty(strErrMsg) Then
                                Throw New Exception("Fehler beim Hinzufügen der Tätigkeit zu " & If(objVormaske.IstReparatur, "Reparatur", "Projekt") &
                                                    " " & objVormaske.Nr & vbNewLine & vbNewLine &
                                                    strErrMsg)
                            End If
                        End If

                        Me.Progress.ProgressMsg2 = "Datei übertragen"
                        ' Creates the whole folder chain if needed; the call does nothing when the
                        ' folder already exists.
                        Directory.CreateDirectory(objDokumentInfo.DokumentPfad)
                        File.Move(strFileName, strTargetFilePath)
                        objDokumentInfo.Uebertragungsstatus = "Datei übertragen."
                    End If
                End If
                Me.DokumentInfos.Add(objDokumentInfo)
                ' The step is counted after the file has been handled, so a thrown exception
                ' leaves the counter at the file that failed.
                Me.Progress.CurrentStep += 1
            Next

            ' Progress is cleared only after a complete run; after an exception it keeps the last
            ' file's messages.
            Me.Progress.ProgressMsg1 = ""
            Me.Progress.ProgressMsg2 = ""
            Me.Progress.CurrentStep = 0
            Me.Progress.StepsCount = 0

        End Sub

        ''' <summary>
        ''' Checks the preconditions on the calling thread and shows a dialog for the first one that
        ''' fails. Only then does it run Uebertragen in the background; any exception from the run
        ''' arrives at the Await, is logged and is shown.
        ''' </summary>
        Public Async Function UebertragenAsync() As Task

            Try

                If Not Directory.Exists(Me.DocumentsDir) Then
                    Classes.DialogService.Instance.ShowMsg("Dokumente Pfad nicht gefunden." & vbNewLine & "Bitte überprüfen Sie die Einstellungen." & vbNewLine & vbNewLine & Me.DocumentsDir,
                               "Fehler", MsgButton.OK, MsgImage.Exclamation, MsgResult.None)
                    Exit Function
                End If
                If Not Directory.Exists(Me.ScanDir) Then
                    Classes.DialogService.Instance.ShowMsg("Scanner-Daten Pfad nicht gefunden." & vbNewLine & "Bitte überprüfen Sie die Einstellungen." & vbNewLine & vbNewLine & Me.ScanDir,
                               "Fehler", MsgButton.OK, MsgImage.Exclamation, MsgResult.None)
                    Exit Function
                End If
                ' An empty list means no category can ever match, so every file would only be
                ' reported as not transferred.
                If Me.ArchivKategorien.Count = 0 Then
                    Classes.DialogService.Instance.ShowMsg("Bitte legen Sie mindestens eine Katgorie in WinArchiv an.", "Fehler", MsgButton.OK, MsgImage.Exclamation, MsgResult.None)
                    Exit Function
                End If
                ' A company is required because its number goes into every stored document and
                ' every target file name.
                If IsNothing(Me.SelFirma) Then
                    Classes.DialogService.Instance.ShowMsg("Bitte wählen Sie eine Firma aus", "Hinweis", MsgButton.OK, MsgImage.Asterisk, MsgResult.None)
                    Exit Function
                End If

                Me.IsBusy = True

                Await Task.Run(Sub() Uebertragen())

            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            Finally
                ' Runs on every exit path, including the early Exit Function returns and failures,
                ' so the busy state cannot stay set.
                Me.IsBusy = False
            End Try

        End Function

#End Region ' Methods

    End Class
End Namespace
