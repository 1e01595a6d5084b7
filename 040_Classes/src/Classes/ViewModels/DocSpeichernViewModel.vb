' Backs a dialog for saving a document: it holds a selected address (customer, supplier, employee
' and so on), an optional project or repair, a target folder, a file name and keywords, and checks
' them before reporting success through DialogResult. Every change to the address number, address
' type, project number or project kind, and each search command, goes through SetAdresse and
' SetProjekt. These load records through repositories and replace Adresse or Projekt, whose
' setters raise change notifications for the computed properties. Picking an address clears the
' project, and picking a project reloads the address from the project's customer. Combobox options
' are positions in fixed text lists, so list order defines the integer mapping.
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf

Namespace Classes.ViewModels

    ''' <summary>
    ''' ViewModel für den Dialog Dokument speichern
    ''' </summary>
    Public Class DocSpeichernViewModel
        Inherits ViewModelBase

#Region "Properties"

        ''' <summary>
        ''' These texts are shown in the comboboxes and also act as lookup keys: every option
        ''' integer is the position of one of these strings in the lists built below, so changing a
        ''' text or the list order changes which index means what.
        ''' </summary>
        Private Const OptTextArchitekt As String = "Architekt"

        Private Const OptTextDokuPfad As String = "In Velvelor Dokumente speichern"

        Private Const OptTextEigenerPfad As String = "Eigener Pfad"

        Private Const OptTextInteressent As String = "Interessent"

        Private Const OptTextKunde As String = "Kunde"

        Private Const OptTextLieferant As String = "Lieferant"

        Private Const OptTextMitarbeiter As String = "Mitarbeiter"

        Private Const OptTextProjekt As String = "Projekt"

        Private Const OptTextReparatur As String = "Reparatur"

        Private Const OptTextSonstige As String = "Sonstige"

#Region "Adresse"

        ''' <summary>
        ''' Backingfield zu property Adresse
        ''' </summary>
        Private _Adresse As New Adresse

        ''' <summary>
        ''' Assigned once in the constructor and handed to every repository and selection dialog, so
        ''' it must be set before SetAdresse or SetProjekt run.
        ''' </summary>
        Private _DA As DataAccess

        ''' <summary>
        ''' Kept apart from Adresse.Adressgruppe: when True, SetAdresse loads the number from the
        ''' employee repository and maps the result into an Adresse, whatever the group says.
        ''' </summary>
        Private _IstMitarbeiterAdresse As Boolean

        ''' <summary>
        ''' Root folder passed to the constructor; it is the base of DokuPfad and the starting value
        ''' of EigenerPfad when no document path is given.
        ''' </summary>
        Private _VelvelorDokuPfad As String

#Region "Adresse - Properties"

        ''' <summary>
        ''' Adress-Art als Option für die Combobox
        ''' </summary>
        Public Property AdressArtOption As Integer
            Get
                ' The employee flag takes precedence over the address group; a group without an
                ' entry, such as Manuell, yields -1, which leaves the combobox without a
                ' selection.
                If IstMitarbeiterAdresse Then
                    Return IstMitarbeiterAdresseToOption(IstMitarbeiterAdresse)
                Else
                    Return AdressArtToOption(Adresse.Adressgruppe)
                End If
            End Get
            Set(pintValue As Integer)
                ' Comparing with the current index skips a reload when the binding writes back the
                ' same value. Selecting index 1 calls SetAdresse(KundenNr, Lieferant, False);
                ' selecting index 5 gives group Manuell (OptionToAdressArt has no case for it)
                ' with the employee flag True. The project number is then cleared while its
                ' repair/project kind is kept.
                If pintValue <> AdressArtOption Then
                    SetAdresse(KundenNr, OptionToAdressArt(pintValue), OptionToIstMitarbeiterAdresse(pintValue))
                    SetProjekt("", Projekt.IstReparatur)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Built anew on each read; positions 0 to 5 are Kunde, Lieferant, Architekt, Interessent,
        ''' Sonstige and Mitarbeiter, and every conversion function looks indexes up here.
        ''' </summary>
        Public ReadOnly Property AdressArtOptionen As List(Of String)
            Get
                Return New List(Of String) From {
                OptTextKunde,
                OptTextLieferant,
                OptTextArchitekt,
                OptTextInteressent,
                OptTextSonstige,
                OptTextMitarbeiter
            }
            End Get
        End Property

        Public Property Adresse As Adresse
            Get
                Return _Adresse
            End Get
            Set(pValue As Adresse)
                ' There is no equality check, so each SetAdresse refreshes every property derived
                ' from the address, including DokuPfad and DateiPfad, even when the same record is
                ' loaded again.
                _Adresse = pValue
                RaisePropertyChanged(AdressArtOptionPropertyName)
                RaisePropertyChanged(KundenNrPropertyName)
                RaisePropertyChanged(AdressePropertyName)
                RaisePropertyChanged(DokuPfadPropertyName)
                RaisePropertyChanged(DateiPfadPropertyName)
                RaisePropertyChanged(KundenBezPropertyName)
                RaisePropertyChanged(ProjektAuswahlMoeglichPropertyName)
            End Set
        End Property

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Property IstMitarbeiterAdresse As Boolean
            Get
                Return _IstMitarbeiterAdresse
            End Get
            Set(pValue As Boolean)
                If pValue <> _IstMitarbeiterAdresse Then
                    _IstMitarbeiterAdresse = pValue
                    ' AdressArtOption is raised as well because its getter reads this flag first.
                    RaisePropertyChanged(IstMitarbeiterAdressePropertyName)
                    RaisePropertyChanged(AdressArtOptionPropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property KundenBez As String
            Get
                ' A manual address that is not an employee has no own data, so the description is
                ' taken from the project's HName1/HOrt instead. Either way the place is appended
                ' only when present: Name1 "X" with Ort "Y" gives "X, Y", with an empty Ort just
                ' "X".
                If Adresse.Adressgruppe <> EnumAdressgruppe.Manuell Or IstMitarbeiterAdresse Then
                    Return Adresse.Name1 & If(Not String.IsNullOrEmpty(Adresse.Ort), ", " & Adresse.Ort, "")
                Else
                    Return Projekt.HName1 & If(Not String.IsNullOrEmpty(Projekt.HOrt), ", " & Projekt.HOrt, "")
                End If
            End Get
        End Property

        Public Property KundenNr As String
            Get
                Return Adresse.KundenNr
            End Get
            Set(pValue As String)
                If Not String.Equals(pValue, Adresse.KundenNr) Then
                    Dim lenuAdressgruppe = Adresse.Adressgruppe
                    ' SetAdresse skips the database for Manuell, so typing a number while the
                    ' group is Manuell switches to Kunde to get a real lookup; clearing the number
                    ' keeps Manuell.
                    If lenuAdressgruppe = EnumAdressgruppe.Manuell And Not String.IsNullOrEmpty(pValue) Then lenuAdressgruppe = EnumAdressgruppe.Kunde

                    SetAdresse(pValue, lenuAdressgruppe, IstMitarbeiterAdresse)
                    ' Any address change detaches the project: the number becomes empty while the
                    ' repair/project kind stays.
                    SetProjekt("", Projekt.IstReparatur)
                End If
            End Set
        End Property

        Public ReadOnly Property VelvelorDokuPfad As String
            Get
                Return _VelvelorDokuPfad
            End Get
        End Property

#End Region

        ''' <summary>
        ''' These constants are passed to RaisePropertyChanged and must match the property names
        ''' exactly, or bindings will not refresh.
        ''' </summary>
        Public Const AdressArtOptionPropertyName As String = "AdressArtOption"

        Public Const AdressePropertyName As String = "Adresse"

        Public Const IstMitarbeiterAdressePropertyName As String = "IstMitarbeiterAdresse"

        Public Const KundenBezPropertyName As String = "KundenBez"

        Public Const KundenNrPropertyName As String = "KundenNr"

#End Region

#Region "Datei"

        ''' <summary>
        ''' Backingfield zu property DateiName
        ''' </summary>
        Private _DateiName As String = ""

#Region "Datei - Properties"

        Public Property DateiName As String
            Get
                Return _DateiName
            End Get
            Set(pValue As String)
                If Not String.Equals(pValue, _DateiName) Then
                    _DateiName = pValue
                    RaisePropertyChanged(DateiNamePropertyName)
                End If
            End Set
        End Property

#End Region

        Public Const DateiNamePropertyName As String = "DateiName"

#End Region

#Region "Datei-Pfad"

        ''' <summary>
        ''' Backingfield zu property EigenerPfad
        ''' </summary>
        Private _EigenerPfad As String = ""

        ''' <summary>
        ''' Index into DateiPfadAuswahlOptionen: 0 selects EigenerPfad, 1 selects DokuPfad. The
        ''' constructor sets it from whether a document path was given.
        ''' </summary>
        Private _DateiPfadAuswahlOption As Integer

#Region "Datei-Pfad - Properties"

        Public ReadOnly Property DateiPfad As String
            Get
                ' Whitespace and trailing backslashes are removed, so "C:\Docs\ " becomes
                ' "C:\Docs"; Cmd_Speichern validates and combines this trimmed value.
                Return If(InDokuPfadSpeichern, DokuPfad, EigenerPfad).Trim.TrimEnd("\"c)
            End Get
        End Property

        Public Property DateiPfadAuswahlOption As Integer
            Get
                Return _DateiPfadAuswahlOption
            End Get
            Set(pValue As Integer)
                If pValue <> _DateiPfadAuswahlOption Then
                    _DateiPfadAuswahlOption = pValue
                    RaisePropertyChanged(DateiPfadAuswahlOptionPropertyName)
                    RaisePropertyChanged(DateiPfadPropertyName)
                    RaisePropertyChanged(InDokuPfadSpeichernPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Position 0 is the own path, position 1 the document folder; the constructor and
        ''' InDokuPfadSpeichern look the indexes up by text rather than using numbers.
        ''' </summary>
        Public ReadOnly Property DateiPfadAuswahlOptionen As List(Of String)
            Get
                Return New List(Of String) From {
                    OptTextEigenerPfad,
                    OptTextDokuPfad
                }
            End Get
        End Property

        Public ReadOnly Property DokuPfad As String
            Get
                Dim lstrDokuPfad = ""
                Try
                    ' All three sub-folders are computed on each read, though only one is used.
                    Dim lstrPfadAdresse = DokuPathHelper.GetAdresseDokuPathSubDir(Adresse.KundenNr, Adresse.Adressgruppe)
                    Dim lstrPfadMitarb = DokuPathHelper.GetMitarbDokuPathSubDir(Adresse.KundenNr)
                    Dim lstrPfadAuftrag = DokuPathHelper.GetAuftragDokuPathSubDir(Projekt.PrjRepNr, Projekt.IstReparatur, Projekt.KundenNr, Projekt.Adressgruppe)
                    ' A project or repair number wins; without one, an employee gets the employee
                    ' folder and any other address the address folder.
                    Dim lstrDokuPfadSub = If(Not String.IsNullOrEmpty(Projekt.PrjRepNr), lstrPfadAuftrag, If(IstMitarbeiterAdresse, lstrPfadMitarb, lstrPfadAdresse))
                    ' Trailing backslashes are trimmed from both parts so the joins use one
                    ' separator: root "D:\Doku\" with sub-folder "A\B\" gives
                    ' "D:\Doku\A\B\Briefe".
                    lstrDokuPfad = VelvelorDokuPfad.TrimEnd("\"c) & "\" & lstrDokuPfadSub.TrimEnd("\"c) & "\Briefe"
                Catch ex As Exception
                    ' On failure the getter shows the error and returns the empty string, which
                    ' Cmd_Speichern then rejects as a missing path when this folder is selected.
                    MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try

                Return lstrDokuPfad
            End Get
        End Property

        Public Property EigenerPfad As String
            Get
                Return _EigenerPfad
            End Get
            Set(pValue As String)
                If Not String.Equals(pValue, _EigenerPfad) Then
                    _EigenerPfad = pValue
                    ' DateiPfad is raised as well because it returns this value while the own path
                    ' option is selected.
                    RaisePropertyChanged(EigenerPfadPropertyName)
                    RaisePropertyChanged(DateiPfadPropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property InDokuPfadSpeichern As Boolean
            Get
                ' True only when the selected index equals the position of the document-folder
                ' text, currently 1.
                Return DateiPfadAuswahlOption = DateiPfadAuswahlOptionen.IndexOf(OptTextDokuPfad)
            End Get
        End Property

#End Region

        Public Const DateiPfadAuswahlOptionPropertyName As String = "DateiPfadAuswahlOption"

        Public Const DateiPfadPropertyName As String = "DateiPfad"

        Public Const DokuPfadPropertyName As String = "DokuPfad"

        Public Const EigenerPfadPropertyName As String = "EigenerPfad"

        Public Const InDokuPfadSpeichernPropertyName As String = "InDokuPfadSpeichern"

#End Region

#Region "Projekt"

        Public Const ProjektArtOptionPropertyName As String = "ProjektArtOption"

        Public Const ProjektAuswahlMoeglichPropertyName As String = "ProjektAuswahlMoeglich"

        Public Const ProjektBezPropertyName As String = "ProjektBez"

        Public Const ProjektNrPropertyName As String = "ProjektNr"

        Public Const ProjektPropertyName As String = "Projekt"

        ''' <summary>
        ''' Backingfield zu property Projekt
        ''' </summary>
        Private _Projekt As IVormaske = New PrjVormaske

#Region "Projekt - Properties"

        Public Property Projekt As IVormaske
            Get
                Return _Projekt
            End Get
            Set(pValue As IVormaske)
                ' As with Adresse there is no equality check; KundenBez, DokuPfad and DateiPfad
                ' are raised because all of them read the project.
                _Projekt = pValue
                RaisePropertyChanged(ProjektPropertyName)
                RaisePropertyChanged(ProjektNrPropertyName)
                RaisePropertyChanged(ProjektArtOptionPropertyName)
                RaisePropertyChanged(ProjektBezPropertyName)
                RaisePropertyChanged(KundenBezPropertyName)
                RaisePropertyChanged(DokuPfadPropertyName)
                RaisePropertyChanged(DateiPfadPropertyName)
            End Set
        End Property

        Public Property ProjektArtOption As Integer
            Get
                ' Index 0 means repair and index 1 project, following ProjektArtOptionen.
                Return IstReparaturToOption(Projekt.IstReparatur)
            End Get
            Set(pintValue As Integer)
                If pintValue <> ProjektArtOption Then
                    ' Switching the kind looks the current number up again in the other
                    ' repository, for example the same number as a repair instead of a project.
                    SetProjekt(ProjektNr, OptionToIstReparatur(pintValue))
                    If Not String.IsNullOrEmpty(ProjektNr) Then
                        ' When a number is present the address follows the project's customer
                        ' number and group, and the employee flag is cleared.
                        SetAdresse(Projekt.KundenNr, Projekt.Adressgruppe, False)
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property ProjektArtOptionen As List(Of String)
            Get
                Return New List(Of String) From {
                    OptTextReparatur,
                    OptTextProjekt
                }
            End Get
        End Property

        Public ReadOnly Property ProjektAuswahlMoeglich As Boolean
            Get
                ' Projects can only be chosen for non-employee addresses whose group is Manuell,
                ' Kunde or Interessent; Lieferant, Architekt and Sonstige exclude them.
                Return Not IstMitarbeiterAdresse And (Adresse.Adressgruppe = EnumAdressgruppe.Manuell Or
                                                      Adresse.Adressgruppe = EnumAdressgruppe.Kunde Or
                                                      Adresse.Adressgruppe = EnumAdressgruppe.Interessent)
            End Get
        End Property

        Public ReadOnly Property ProjektBez As String
            Get
                Return Projekt.Suchbegriff
            End Get
        End Property

        Public Property ProjektNr As String
            Get
                Return Projekt.PrjRepNr
            End Get
            Set(pValue As String)
                If Not String.Equals(pValue, Projekt.PrjRepNr) Then
                    ' The kind is kept and only the number changes. If the number is not empty
                    ' afterwards, the address is reloaded from the project, the same rule
                    ' ProjektArtOption uses.
                    SetProjekt(pValue, Projekt.IstReparatur)
                    If Not String.IsNullOrEmpty(Projekt.PrjRepNr) Then
                        SetAdresse(Projekt.KundenNr, Projekt.Adressgruppe, False)
                    End If
                End If
            End Set
        End Property

#End Region

#End Region

#Region "Schlagworte"

        ''' <summary>
        ''' Backingfield zu property Schlagworte
        ''' </summary>
        Private _Schlagworte As String = ""

#Region "Schlagworte"

        Public Property Schlagworte As String
            Get
                Return _Schlagworte
            End Get
            Set(pValue As String)
                If Not String.Equals(pValue, _Schlagworte) Then
                    _Schlagworte = pValue
                    RaisePropertyChanged(SchlagwortePropertyName)
                End If
            End Set
        End Property

#End Region

        Public Const SchlagwortePropertyName As String = "Schlagworte"

#End Region

#Region "Dialog"

        ''' <summary>
        ''' Stays Nothing until a command decides; Cmd_Abbrechen sets False and Cmd_Speichern sets
        ''' True only after all its checks pass.
        ''' </summary>
        Private _DialogResult As Boolean?

        Public Property DialogResult As Boolean?
            Get
                Return _DialogResult
            End Get
            Set(pValue As Boolean?)
                _DialogResult = pValue
                ' Raised on every assignment, including repeats of the same value, because the
                ' commands report their outcome only through this property.
                RaisePropertyChanged("DialogResult")
            End Set
        End Property

#End Region

#End Region

#Region "Commands"

        ''' <summary>
        ''' None of the commands has a canExecute delegate, so all of them can always run; errors
        ''' are handled inside each handler.
        ''' </summary>
        Private _AbbrechenCommand As New RelayCommand(AddressOf Cmd_Abbrechen, False)

        Private _DateiPfadAuswahlCommand As New RelayCommand(AddressOf Cmd_DateiPfadAuswahl, False)

        Private _KundeSuchenCommand As New RelayCommand(AddressOf Cmd_KundeSuchen, False)

        Private _ProjektSuchenCommand As New RelayCommand(AddressOf Cmd_ProjektSuchen, False)

        Private _SpeichernCommand As New RelayCommand(AddressOf Cmd_Speichern, False)

        Public ReadOnly Property AbbrechenCommand As RelayCommand
            Get
                Return _AbbrechenCommand
            End Get
        End Property

        Public ReadOnly Property DateiPfadAuswahlCommand As RelayCommand
            Get
                Return _DateiPfadAuswahlCommand
            End Get
        End Property

        Public ReadOnly Property KundeSuchenCommand As RelayCommand
            Get
                Return _KundeSuchenCommand
            End Get
        End Property

        Public ReadOnly Property ProjektSuchenCommand As RelayCommand
            Get
                Return _ProjektSuchenCommand
            End Get
        End Property

        Public ReadOnly Property SpeichernCommand As RelayCommand
            Get
                Return _SpeichernCommand
            End Get
        End Property

        Private Sub Cmd_Abbrechen()
            Try
                DialogResult = False

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End Sub

        Private Sub Cmd_DateiPfadAuswahl()
            Try
                ' The folder browser starts at the current own path. An empty or Nothing result,
                ' such as after cancelling, leaves the path unchanged.
                Dim pstrNewPath = PathHelper.OpenFolderBrowser(EigenerPfad, True, "Dateipfad auswählen")
                If String.IsNullOrEmpty(pstrNewPath) Then Exit Sub
                ' Only EigenerPfad changes; while the document-folder option is selected,
                ' DateiPfad still returns DokuPfad.
                EigenerPfad = pstrNewPath

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Private Sub Cmd_KundeSuchen()
            Try
                ' eventuell Adressgruppe "Manuell" zu "Kunde" umbiegen
                Dim lenuAdressgruppe = Adresse.Adressgruppe
                ' Manuell has no records to search, so the search opens on customers.
                If lenuAdressgruppe = EnumAdressgruppe.Manuell Then lenuAdressgruppe = EnumAdressgruppe.Kunde

                Dim lobjAdresse = CType(Nothing, Adresse)
                If IstMitarbeiterAdresse Then
                    ' Mitarbeiter auswählen, dann Adresse mit Mitarbeiterdaten mappen
                    Dim lobjMitarbeiter = AuswahlService.MitarbeiterAuswaehlen(DA, "")
                    If Not IsNothing(lobjMitarbeiter) Then
                        lobjAdresse = New Adresse
                        MitarbeiterAdresseMapper.Map(lobjMitarbeiter, lobjAdresse)
                    End If

                Else
                    ' Adresse auswählen
                    lobjAdresse = AuswahlService.AdresseAuswaehlen(DA, lenuAdressgruppe, "", False, Nothing)
                End If

                ' ausgewählte Adresse übernehmen, Projekt zurücksetzen
                If Not IsNothing(lobjAdresse) Then
                    ' The selection is not stored directly: it is reloaded by number and group
                    ' through SetAdresse, keeping the current employee flag, and the project is
                    ' cleared as on any address change.
                    SetAdresse(lobjAdresse.KundenNr, lobjAdresse.Adressgruppe, IstMitarbeiterAdresse)
                    SetProjekt("", Projekt.IstReparatur)
                End If

            Catch ex As Exception
                ' Any cursor override is reset before the error box so the pointer does not stay
                ' changed.
                Mouse.OverrideCursor = Cursors.Arrow
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Private Sub Cmd_ProjektSuchen()
            Try
                ' The reference is the address abbreviation followed by the number, such as "K"
                ' and "1001" giving "K1001", or empty when no number is set. The leading "" &
                ' turns a Nothing abbreviation into an empty string.
                Dim pstrRefKuerzel = If(Not String.IsNullOrEmpty(Adresse.KundenNr), "" & Adresse.AdressKuerzel & Adresse.KundenNr, "")

                ' Projekt auswählen, ggf. Adress-Daten mitgeben, falls nicht gefunden und neu angelegt werden soll
                Dim lobjProjekt = AuswahlService.ProjektAuswaehlen(DA, Projekt.IstReparatur, pstrRefKuerzel)
                If Not IsNothing(lobjProjekt) Then
                    ' The selected project is reloaded by number and kind, and then the address
                    ' follows the project's customer with the employee flag cleared.
                    SetProjekt(lobjProjekt.PrjRepNr, lobjProjekt.IstReparatur)
                    SetAdresse(Projekt.KundenNr, Projekt.Adressgruppe, False)
                End If

            Catch ex As Exception
                Mouse.OverrideCursor = Cursors.Arrow
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' The checks run in order: file name, path present, path rooted, a database record for
        ''' project or address, then extension and overwrite. Any failure shows a message and
        ''' returns without setting DialogResult, so the dialog stays open. The file itself is not
        ''' written here.
        ''' </summary>
        Private Sub Cmd_Speichern()
            Try
                If String.IsNullOrEmpty(DateiName.Trim) Then
                    MessageBox.Show("Bitte geben Sie einen Dateinamen ein.",
                                    "CodexWordAddIn - Dokument speichern", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                If String.IsNullOrEmpty(DateiPfad) Then
                    MessageBox.Show("Bitte wählen Sie einen Dateipfad aus.",
                                    "CodexWordAddIn - Dokument speichern", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' Rejects relative entries such as "Docs\Briefe" that would resolve against the
                ' process's working directory.
                If Not System.IO.Path.IsPathRooted(DateiPfad) Then
                    MessageBox.Show("Ungültige Dateipfad-Angabe:" & vbNewLine & DateiPfad,
                                    "CodexWordAddIn - Dokument speichern", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' RecordNr 0 on both objects means neither was loaded from the database, since a
                ' not-found lookup leaves a placeholder. The message names the project or repair
                ' when a number is set, otherwise the address.
                If Projekt.RecordNr = 0 And Adresse.RecordNr = 0 Then
                    Dim lstrMsg As String = "In der Datenbank wurde "
                    If Not String.IsNullOrEmpty(ProjektNr) Then
                        lstrMsg &= If(Projekt.IstReparatur, "die Reparatur", "das Projekt") & " mit der Nr. " & ProjektNr
                    Else
                        lstrMsg &= "die Adresse mit der Nr. " & KundenNr
                    End If
                    lstrMsg &= " nicht gefunden."
                    MessageBox.Show(lstrMsg, "CodexWordAddIn - Dokument speichern", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' Sicherstellen dass der Dateiname die richtige Extension hat
                Dim lstrDokPfadName = System.IO.Path.Combine(DateiPfad, DateiName)
                ' The check ignores case: "Brief" becomes "Brief.docx", "Brief.DOCX" is kept, and
                ' "Brief.doc" becomes "Brief.doc.docx".
                If Not lstrDokPfadName.EndsWith(".docx", StringComparison.InvariantCultureIgnoreCase) Then
                    lstrDokPfadName &= ".docx"
                End If

                ' Abfrage überschreiben
                If System.IO.File.Exists(lstrDokPfadName) Then
                    ' The default button is No, and any answer other than Yes aborts the save
                    ' without setting a result.
                    If MessageBox.Show("Die Datei " & lstrDokPfadName & " existiert bereits. Soll sie überschrieben werden?",
                                      "CodexWordAddIn - Datei überschreiben",
                                      MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) <> MessageBoxResult.Yes Then Exit Sub
                End If

                DialogResult = True

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Order matters here. The data access and root folder are stored first, because the path
        ''' properties and both setters below read them.
        ''' </summary>
        Public Sub New(pDA As DataAccess, pstrVelvelorDokuPfad As String,
                       pstrKundenNr As String, penuAdressArt As EnumAdressgruppe,
                       pstrProjektNr As String, pbolReparatur As Boolean,
                       pstrDocPath As String, pstrDocName As String,
                       pbolIstMitarbeiterAdresse As Boolean)
            Try
                _DA = pDA
                _VelvelorDokuPfad = pstrVelvelorDokuPfad
                ' No document path selects the document folder (index 1); a given path selects the
                ' own path (index 0) and is used as EigenerPfad.
                DateiPfadAuswahlOption = If(String.IsNullOrEmpty(pstrDocPath), DateiPfadAuswahlOptionen.IndexOf(OptTextDokuPfad), DateiPfadAuswahlOptionen.IndexOf(OptTextEigenerPfad))
                EigenerPfad = If(String.IsNullOrEmpty(pstrDocPath), VelvelorDokuPfad, pstrDocPath)
                DateiName = pstrDocName

                ' With a project number, the customer arguments are ignored: the address is taken
                ' from the project's customer, and the employee flag is False.
                If Not String.IsNullOrEmpty(pstrProjektNr) Then
                    ' Projekt- bzw Reparaturnummer übergeben
                    SetProjekt(pstrProjektNr, pbolReparatur)
                    ' Adresse zuletzt aufrufen, sie wird beim Aufruf von SetProjekt immer wieder initialisiert
                    SetAdresse(Projekt.KundenNr, Projekt.Adressgruppe, False)
                Else
                    ' Adresse übernehmen
                    SetAdresse(pstrKundenNr, penuAdressArt, pbolIstMitarbeiterAdresse)
                    ' Without a number an empty project of kind Projekt is loaded, regardless of
                    ' pbolReparatur.
                    SetProjekt("", False)
                End If

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

#End Region

#Region "common methods"

        Private Function AdressArtToOption(penuAdressArt As EnumAdressgruppe) As Integer
            ' Manuell and any group without a case here return -1, meaning no combobox selection.
            Select Case penuAdressArt
                Case EnumAdressgruppe.Kunde : Return AdressArtOptionen.IndexOf(OptTextKunde)
                Case EnumAdressgruppe.Lieferant : Return AdressArtOptionen.IndexOf(OptTextLieferant)
                Case EnumAdressgruppe.Architekt : Return AdressArtOptionen.IndexOf(OptTextArchitekt)
                Case EnumAdressgruppe.Interessent : Return AdressArtOptionen.IndexOf(OptTextInteressent)
                Case EnumAdressgruppe.Sonstige : Return AdressArtOptionen.IndexOf(OptTextSonstige)
                Case Else : Return -1
            End Select
        End Function

        ''' <summary>
        ''' Only the True branch is reached from AdressArtOption; False yields -1 for symmetry with
        ''' AdressArtToOption.
        ''' </summary>
        Private Function IstMitarbeiterAdresseToOption(pbolIstMitarbeiterAdresse As Boolean) As Integer
            If pbolIstMitarbeiterAdresse Then
                Return AdressArtOptionen.IndexOf(OptTextMitarbeiter)
            Else
                Return -1
            End If
        End Function

        Private Function IstReparaturToOption(pbolIstReparatur As Boolean) As Integer
            If pbolIstReparatur Then
                Return ProjektArtOptionen.IndexOf(OptTextReparatur)
            Else
                Return ProjektArtOptionen.IndexOf(OptTextProjekt)
            End If
        End Function

        Private Function OptionToAdressArt(pintOption As Integer) As EnumAdressgruppe
            ' The case values are IndexOf results computed at run time. Index 5 (Mitarbeiter), -1
            ' and any out-of-range value fall through to Manuell; the employee flag itself comes
            ' from OptionToIstMitarbeiterAdresse.
            Select Case pintOption
                Case AdressArtOptionen.IndexOf(OptTextKunde) : Return EnumAdressgruppe.Kunde
                Case AdressArtOptionen.IndexOf(OptTextLieferant) : Return EnumAdressgruppe.Lieferant
                Case AdressArtOptionen.IndexOf(OptTextArchitekt) : Return EnumAdressgruppe.Architekt
                Case AdressArtOptionen.IndexOf(OptTextInteressent) : Return EnumAdressgruppe.Interessent
                Case AdressArtOptionen.IndexOf(OptTextSonstige) : Return EnumAdressgruppe.Sonstige
                Case Else : Return EnumAdressgruppe.Manuell
            End Select
        End Function

        Private Function OptionToIstMitarbeiterAdresse(pintOption As Integer) As Boolean
            Return pintOption = AdressArtOptionen.IndexOf(OptTextMitarbeiter)
        End Function

        Private Function OptionToIstReparatur(pintOption As Integer) As Boolean
            ' Only the index of the repair text gives True; 1, -1 or any other value means
            ' project.
            Return pintOption = ProjektArtOptionen.IndexOf(OptTextReparatur)
        End Function

#Region "Setter"

        ''' <summary>
        ''' An employee is looked up in the employee repository and mapped into a new Adresse. Other
        ''' groups use AdresseRepository for that group, and Manuell does no lookup at all. A
        ''' repository error message aborts before any state changes.
        ''' </summary>
        Private Sub SetAdresse(pstrKundenNr As String, penuAdressArt As EnumAdressgruppe, pbolIstMitarbeiterAdresse As Boolean)
            Try
                ' vorbelegegen
                Dim lobjAdresse = CType(Nothing, Adresse)

                Dim lstrErrMsg As String = ""

                If pbolIstMitarbeiterAdresse Then
                    Dim lrepMa As New VelvelorMitarbeiterRepository(DA)
                    Dim lobjMa = lrepMa.GetByNummer(pstrKundenNr, lstrErrMsg)
                    If Not IsNothing(lobjMa) Then
                        lobjAdresse = New Adresse
                        MitarbeiterAdresseMapper.Map(lobjMa, lobjAdresse)

                    End If

                ElseIf penuAdressArt <> EnumAdressgruppe.Manuell Then
                    Dim lrepAdresse As New AdresseRepository(DA, penuAdressArt)
                    lobjAdresse = lrepAdresse.GetByKundenNr(pstrKundenNr, lstrErrMsg)

                End If

                If Not String.IsNullOrEmpty(lstrErrMsg) Then
                    MessageBox.Show("Fehler beim Laden der Adressdaten aus der Datenbank" & vbNewLine & vbNewLine &
                                    lstrErrMsg,
                                    "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If

                ' The flag is assigned before Adresse so that the notifications raised by the
                ' Adresse setter, such as those for AdressArtOption, ProjektAuswahlMoeglich,
                ' KundenBez and DokuPfad, read the new flag.
                IstMitarbeiterAdresse = pbolIstMitarbeiterAdresse
                ' When nothing was found, or for Manuell, a placeholder keeps the entered number
                ' and group so they stay visible in the dialog.
                Adresse = If(lobjAdresse, New Adresse With {.KundenNr = pstrKundenNr, .Adressgruppe = penuAdressArt})

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' The repository is chosen by kind, and an empty number is looked up as well. A load error
        ''' shows a message and keeps the old Projekt. When nothing is found, a placeholder of the
        ''' type matching the requested kind holds the number.
        ''' </summary>
        Private Sub SetProjekt(pstrProjektNr As String, pbolIstReparatur As Boolean)
            Try
                ' vorbelegen
                Dim lobjProjekt = CType(Nothing, IVormaske)
                Dim lstrErrMsg As String = ""

                If pbolIstReparatur Then
                    'Reparatur
                    Dim lrepReparatur As New RepVormaskeRepository(DA)
                    lobjProjekt = lrepReparatur.GetByRepNr(pstrProjektNr, lstrErrMsg)
                Else
                    Dim lrepProjekt As New PrjVormaskeRepository(DA)
                    lobjProjekt = lrepProjekt.GetByPrjNr(pstrProjektNr, lstrErrMsg)
                End If

                ' Message ausgeben, falls beim Laden ein Fehler aufgetreten ist
                If Not String.IsNullOrEmpty(lstrErrMsg) Then
                    MessageBox.Show("Fehler beim Laden der Projektdaten aus der Datenbank" & vbNewLine & vbNewLine &
                                    lstrErrMsg,
                                    "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                ElseIf IsNothing(lobjProjekt) Then
                    If pbolIstReparatur Then
                        Projekt = New RepVormaske() With {.PrjRepNr = pstrProjektNr}
                    Else
                        Projekt = New PrjVormaske() With {.PrjRepNr = pstrProjektNr}
                    End If
                Else
                    Projekt = lobjProjekt
                End If

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

#End Region

#End Region

    End Class
End Namespace
