' Lets the user pick an address, an employee, or a project or repair in a SuchMasken search
' dialog, then loads the chosen record through the matching repository. Each public method follows
' the same path. It builds dialog settings from the DataAccess via CreateSuchMaskenEinstellungen,
' runs the search, and checks the dialog's LastError. It then decodes the returned key string and
' reads the entity. Failures are shown in a message box and mostly end in Nothing, and an empty
' search result also gives Nothing, but silently, so callers only test for Nothing.
Namespace Classes
Public Class AuswahlService

    ''' <summary>
    ''' Copies the connection data and company number from the DataAccess into a fresh settings
    ''' object for each dialog; the Telerik theme is fixed to "Vista" for every search.
    ''' </summary>
    Private Shared Function CreateSuchMaskenEinstellungen(pDA As Common.VB.Classes.DataAccess) As SuchMasken.Classes.SuchMaskenEinstellungen
        CreateSuchMaskenEinstellungen = New SuchMasken.Classes.SuchMaskenEinstellungen() With {
                        .DatabasePath = pDA.DatabasePath,
                        .FirmenNr = pDA.FirmenNr,
                        .SQLPassword = pDA.Password,
                        .SQLUser = pDA.User,
                        .SQLServer = pDA.Server,
                        .TelerikTheme = "Vista"
        }
    End Function

    ''' <summary>
    ''' Returns the chosen address, or Nothing on an empty result or error. prefAnsprechpartner is
    ''' only written when the result carries a non-zero contact record number; otherwise the
    ''' caller's value stays unchanged.
    ''' </summary>
    Public Shared Function AdresseAuswaehlen(pDA As Common.VB.Classes.DataAccess, penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe, pstrSuchText As String, pbolAnsprechpartnerSuche As Boolean, Optional ByRef prefAnsprechpartner As Common.VB.Data.Entities.Ansprechpartner = Nothing) As Common.VB.Data.Entities.Adresse

        Try

            Dim suchMaskenEinstellungen As SuchMasken.Classes.SuchMaskenEinstellungen = AuswahlService.CreateSuchMaskenEinstellungen(pDA)

            Dim adressenSuchmaske As New SuchMasken.Classes.SuchMaskeAdressen(suchMaskenEinstellungen)

            Dim strRecherchiertAdressart As String = ""
            Dim strRecherchiertAdressSettingroot As String = ""

            ' Sets the window title prefix and the settings root per address group. A group not
            ' listed leaves both empty, giving the title "Adresse auswählen". "Sonstige " ends in
            ' a space rather than a hyphen so the title reads "Sonstige Adresse auswählen".
            Select Case penuAdressArt
                Case Common.VB.Data.Entities.EnumAdressgruppe.Kunde
                    strRecherchiertAdressart = "Kunden-"
                    strRecherchiertAdressSettingroot = "SKUNDE"
                Case Common.VB.Data.Entities.EnumAdressgruppe.Interessent
                    strRecherchiertAdressart = "Interessenten-"
                    strRecherchiertAdressSettingroot = "SINTER"
                Case Common.VB.Data.Entities.EnumAdressgruppe.Lieferant
                    strRecherchiertAdressart = "Lieferanten-"
                    strRecherchiertAdressSettingroot = "SLIEFE"
                Case Common.VB.Data.Entities.EnumAdressgruppe.Architekt
                    strRecherchiertAdressart = "Architekten-"
                    strRecherchiertAdressSettingroot = "SARCHI"
                Case Common.VB.Data.Entities.EnumAdressgruppe.Sonstige
                    strRecherchiertAdressart = "Sonstige "
                    strRecherchiertAdressSettingroot = "SADRES"
            End Select

            Dim strEinstellung_Fenstertitel As String = strRecherchiertAdressart & "Adresse auswählen"

            ' The hint text is only shown when contact selection is switched on; otherwise an
            ' empty hint is passed.
            Dim strEinstellung_Zusatzhinweis As String = If(pbolAnsprechpartnerSuche, "Ansprechpartener können per Doppelklick in der Ansprechpartener-Tabelle ausgewählt werden.", "")

            Dim sucheErgebnis As String = adressenSuchmaske.AdressSuche(
                                                        SuchMasken.EnumSettingsDB.SASIEXT,
                                                        strRecherchiertAdressSettingroot,
                                                        strEinstellung_Fenstertitel,
                                                        False,
                                                        pstrSuchText,
                                                        strEinstellung_Zusatzhinweis,
                                                        0,
                                                        pbolAnsprechpartnerSuche,
                                                        0)

            ' LastError is checked before the result, so a dialog error is reported and ends the
            ' method even if a result string came back.
            If Not String.IsNullOrEmpty(adressenSuchmaske.LastError) Then
                System.Windows.MessageBox.Show("Fehler bei der Adress-Suche: " & vbNewLine & adressenSuchmaske.LastError, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Return Nothing
            End If

            If String.IsNullOrEmpty(sucheErgebnis) Then
                Return Nothing
            End If

            ' The result is a group letter followed by the address number and optionally a comma
            ' and contact record number. For example, "K1234,56" gives letter "K", number "1234"
            ' and contact 56. A leading "H" is looked up as "S".
            Dim low As String = Left$(sucheErgebnis, 1)
            If low = "H" Then low = "S"

            ' Mid$ is 1-based, so starting at 2 drops only the leading letter.
            Dim ohneLow As String = Mid$(sucheErgebnis, 2)
            Dim ansprechpartnerRecordNr As Integer = 0

            ' IndexOf is 0-based while Mid$ is 1-based, hence posAnsprechp + 2. In "1234,56" the
            ' comma is at index 4, Mid$ from 6 gives "56" and Left$ of 4 gives "1234". A contact
            ' part that does not parse leaves the record number at 0, so no contact is read.
            Dim posAnsprechp As Integer = ohneLow.IndexOf(",")
            If posAnsprechp >= 0 Then
                Integer.TryParse(Mid$(ohneLow, posAnsprechp + 2), ansprechpartnerRecordNr)
                ohneLow = Left$(ohneLow, posAnsprechp)
            End If

            ' The repository group comes from the letter in the result, not from penuAdressArt, so
            ' the loaded address follows what the dialog returned.
            Dim eintragBrowseClass As Common.VB.Data.Entities.EnumAdressgruppe = Common.VB.Data.Entities.Adresse.GetAdressgruppe(low)
            Dim fehler As String = ""

            ' Read errors come back as text in fehler rather than as exceptions; a non-empty value
            ' means the address could not be read.
            Dim ret = New Common.VB.Data.Repositories.AdresseRepository(pDA, eintragBrowseClass).GetByKundenNr(ohneLow, fehler)
            If Not String.IsNullOrEmpty(fehler) Then
                System.Windows.MessageBox.Show($"Fehler beim Einlesen der {strRecherchiertAdressart}Adresse mit der Nr {ohneLow}" & vbNewLine & fehler, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Return Nothing
            End If

            ' A contact read error is shown but does not abort: the address is still returned and
            ' prefAnsprechpartner receives whatever the repository returned. fehler is reused here
            ' and is still empty from the successful address read.
            If ansprechpartnerRecordNr <> 0 Then
                Dim ansprechpartner As Common.VB.Data.Entities.Ansprechpartner = New Common.VB.Data.Repositories.AnsprechpartnerRepository(pDA, eintragBrowseClass).GetByRecordNr(ansprechpartnerRecordNr, fehler)
                If Not String.IsNullOrEmpty(fehler) Then
                    System.Windows.MessageBox.Show($"Fehler beim Einlesen des {strRecherchiertAdressart}Ansprechpartners (RecordNr: {ansprechpartnerRecordNr})" & vbNewLine & fehler, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                End If
                prefAnsprechpartner = ansprechpartner
            End If
            Return ret


        Catch ex As Exception
            ' Any unexpected exception is shown with the ErrorHelper message and turned into
            ' Nothing, so no exception reaches the caller.
            System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow as the address selection, but for employees, with no hint text and no extra
    ''' selection.
    ''' </summary>
    Public Shared Function MitarbeiterAuswaehlen(pDA As Common.VB.Classes.DataAccess, pstrSuchText As String) As Common.VB.Data.Entities.Mitarbeiter

        Try

            Dim suchMaskenEinstellungen As SuchMasken.Classes.SuchMaskenEinstellungen = AuswahlService.CreateSuchMaskenEinstellungen(pDA)

            Dim sucheMaske As New SuchMasken.Classes.SuchMaskeMitarbeiter(suchMaskenEinstellungen)

            Dim strEinstellung_Fenstertitel As String = "Mitarbeiter auswählen"

            Dim suchErgebnis As String = sucheMaske.MitarbeiterSuche(SuchMasken.EnumSettingsDB.SASIEXT,
                                                        strEinstellung_Fenstertitel,
                                                        False,
                                                        pstrSuchText,
                                                        "",
                                                        0,
                                                        False,
                                                        0)

            If Not String.IsNullOrEmpty(sucheMaske.LastError) Then
                System.Windows.MessageBox.Show("Fehler bei der Mitarbeiter-Suche: " & vbNewLine & sucheMaske.LastError, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Return Nothing
            End If

            If String.IsNullOrEmpty(suchErgebnis) Then
                Return Nothing
            End If

            ' The whole result is used as the employee key, unlike the address and project results
            ' whose first character is removed.
            Dim kurzzeichen As String = suchErgebnis
            Dim fehler As String = ""

            Dim ret = New Common.VB.Data.Repositories.VelvelorMitarbeiterRepository(pDA).GetByNummer(kurzzeichen, fehler)
            If Not String.IsNullOrEmpty(fehler) Then
                System.Windows.MessageBox.Show($"Fehler beim Einlesen des Mitarbeiters mit der Nr {kurzzeichen}" & vbNewLine & fehler, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Return Nothing
            End If
            Return ret


        Catch ex As Exception
            System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Opens either the repair or the project search depending on pbolReparatur and returns the
    ''' record through IVormaske, read from the repair or the project repository accordingly.
    ''' </summary>
    Public Shared Function ProjektAuswaehlen(pDA As Common.VB.Classes.DataAccess, pbolReparatur As Boolean, pstrSuchText As String) As Common.VB.Data.Entities.IVormaske

        ' Needed because the Catch block has no Return; after an exception the function ends with
        ' this preset Nothing.
        ProjektAuswaehlen = Nothing

        Try

            Dim suchMaskenEinstellungen As SuchMasken.Classes.SuchMaskenEinstellungen = AuswahlService.CreateSuchMaskenEinstellungen(pDA)

            Dim sucheMaske As New SuchMasken.Classes.SuchMaskeProjekteReparaturen(suchMaskenEinstellungen)

            Dim projektOderReparatur As String = If(pbolReparatur, "Reparatur", "Projekt")
            Dim strEinstellung_Fenstertitel As String = $"{projektOderReparatur} auswählen"

            ' The two search-type flags built from pbolReparatur are always opposite, so only one
            ' kind of record is offered.
            Dim suchErgebnis As String = sucheMaske.ProjektReparaturSuche(
                                         SuchMasken.EnumSettingsDB.SASIEXT,
                                         strEinstellung_Fenstertitel,
                                         False,
                                         pstrSuchText,
                                         "",
                                         Not pbolReparatur,
                                         pbolReparatur,
                                         False,
                                         False,
                                         0,
                                         "",
                                         "",
                                         False,
                                         False,
                                         0)

            If Not String.IsNullOrEmpty(sucheMaske.LastError) Then
                System.Windows.MessageBox.Show($"Fehler bei der {projektOderReparatur}-Suche: " & vbNewLine & sucheMaske.LastError, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Return Nothing
            End If

            If String.IsNullOrEmpty(suchErgebnis) Then
                Return Nothing
            End If

            ' The first character is dropped and the rest is the number, e.g. "P4711" gives
            ' "4711"; the dropped character is not checked against pbolReparatur.
            Dim nummer As String = Mid$(suchErgebnis, 2)
            Dim fehler As String = ""

            If pbolReparatur Then
                Dim ret = New Common.VB.Data.Repositories.RepVormaskeRepository(pDA).GetByRepNr(nummer, fehler)
                If Not String.IsNullOrEmpty(fehler) Then
                    System.Windows.MessageBox.Show($"Fehler beim Einlesen des Reparatur-Projekts mit der Nr {nummer}" & vbNewLine & fehler, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                    Return Nothing
                End If
                Return ret

            Else
                Dim ret = New Common.VB.Data.Repositories.PrjVormaskeRepository(pDA).GetByPrjNr(nummer, fehler)
                If Not String.IsNullOrEmpty(fehler) Then
                    System.Windows.MessageBox.Show($"Fehler beim Einlesen des Projekts mit der Nr {nummer}" & vbNewLine & fehler, "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                    Return Nothing
                End If
                Return ret
            End If

        Catch ex As Exception
            ' No Return follows, so the function yields the Nothing set at its start.
            System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try

    End Function

End Class
End Namespace
