' Code-behind for a dialog that imports a drone roof survey file and shows two lists of project
' positions, so calculation values can be copied from a source position to a target one. Loaded
' must run first, because it creates the view model that every other handler reaches through VM.
' It also loads both lists, fills the project info texts and restores three copy flags. The search
' button parses a chosen file into display rows, and the copy button hands off to the view model.
' OK, Cancel and the title bar close all end in the Closing handler, which decides whether
' CommandClose saves the flags.
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Imports DrohnenAufmass.Renralio
Imports DrohnenAufmass.ViewModels

Namespace DrohnenAufmass
    Public Class MainWindow

        Private _SuchmaskenService As Classes.SuchMaskenService = Nothing

        ''' <summary>
        ''' Converts DataContext implicitly to the view model type; it is Nothing until Loaded
        ''' assigns a new MainWindowViewModel, so a handler firing earlier would fail on its first
        ''' member access.
        ''' </summary>
        Private ReadOnly Property VM() As MainWindowViewModel
            Get
                Return DataContext
            End Get
        End Property

#Region "Button Events"
        Private Sub Evt_btnCopy_Click(sender As Object, e As RoutedEventArgs) Handles btnCopy.Click
            VM.CommandConfirm()
        End Sub


        Private Sub Evt_btnSuche_Click(sender As Object, e As RoutedEventArgs) Handles btnSuche.Click
            Try
                Dim ofd As New Microsoft.Win32.OpenFileDialog()
                ' ShowDialog returns a nullable Boolean; comparing Nothing with True yields
                ' Nothing, which If treats as False, so cancelling leaves the path and the shown
                ' data unchanged.
                Dim bResult As Boolean? = ofd.ShowDialog()

                If bResult = True Then
                    ' The path must be stored first because ImportDroneData reads it from
                    ' VM.DateiPfad; a file that then fails to parse still leaves this path in the
                    ' view model.
                    VM.DateiPfad = ofd.FileName
                    ImportDroneData()
                End If
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Runs on every close path: OK and Cancel set DialogResult, which closes the dialog and
        ''' lands here, while the title bar close leaves it Nothing. Closing is never cancelled;
        ''' this only decides whether the flags are saved.
        ''' </summary>
        Private Sub Evt_MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
            Dim bolOK As Boolean = False

            If DialogResult Is Nothing Then
                ' With no dialog result, the user is asked only when both lists report a
                ' selection; otherwise the window closes unsaved. And evaluates both operands,
                ' unlike AndAlso.
                If VM.FremdProjektPositionen.ItemsSelected And VM.EigeneProjektPositionen.ItemsSelected Then
                    If MessageBox.Show("Wollen Sie wirklich speichern?", "Kalkulationswerte übernehmen",
                                   MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        bolOK = True
                    End If
                End If
            Else
                ' DialogResult is not Nothing in this branch, so it converts directly: True after
                ' OK, False after Cancel or a failed load.
                bolOK = DialogResult
            End If

            If bolOK Then
                VM.CommandClose()
            End If
        End Sub

        Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            Try
                DataContext = New MainWindowViewModel()

                TelerikThemeEinstellen(AppSettings.Instance.TelerikTheme)
                Dim strError As String = String.Empty

                'Daten für ListView holen
                Dim oEigeneserv = New ProjektPositionRepository(AppSettings.Instance.DataAccess)
                Dim EigeneProjektpositionen As List(Of ProjektPosition) = New List(Of ProjektPosition)()
                Dim alEigene As List(Of ProjektPosition)
                ' Errors come back through strError, not as exceptions; any non-empty text aborts
                ' the load, and setting DialogResult to False closes the dialog through Closing
                ' without saving.
                alEigene = oEigeneserv.GetListByPrjNrVariante(AppSettings.Instance.PrjNr, AppSettings.Instance.VariantenNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strMsg As String = "Fehler beim Laden der Projektpositionen"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    DialogResult = False
                    Return
                End If
                EigeneProjektpositionen = alEigene.OrderBy(Function(p) p.LfdNr).ToList

                'Daten für ListView holen
                Dim FremdProjektpositionen As List(Of ProjektPosition) = New List(Of ProjektPosition)()
                Dim alFremd As List(Of ProjektPosition)
                ' Same repository, project number and variant as the first load, so source and
                ' target start from the same positions; strError is still empty here, since any
                ' earlier error returned above.
                alFremd = oEigeneserv.GetListByPrjNrVariante(AppSettings.Instance.PrjNr, AppSettings.Instance.VariantenNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strMsg As String = "Fehler beim Laden der Projektpositionen"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    DialogResult = False
                    Return
                End If
                FremdProjektpositionen = alFremd.OrderBy(Function(p) p.LfdNr).ToList

                ' Positionsfarben einlesen
                Dim oPosFarben = New PositionsFarben()
                oPosFarben = AppSettings.Instance.Konfig.PositionsFarben

                VM.XMLDateiPfad = AppSettings.Instance.XMLDateiPfad

                ' Listen mit Eigenen Werte bzw. Ursprungswerte anlegen
                VM.EigeneProjektPositionen = New ProjektPositionenViewModel(EigeneProjektpositionen, oPosFarben, False)
                ' Both lists get the same sorted data and colours; the last argument is False for
                ' the own target list and True for the foreign source list, and both setters mark
                ' the view model as modified.
                VM.FremdProjektPositionen = New ProjektPositionenViewModel(FremdProjektpositionen, oPosFarben, True)

                'Doppelte Positionen suchen
                VM.VonNachListen = New List(Of VonNachListenKlasse)

                ' Projektinfo abrufen
                VM.FremdProjektInfo = GetPrjInfoProjekt(AppSettings.Instance.PrjNr, False)
                ' Both texts describe the same project number; the Boolean only selects the
                ' Ursprung or Ziel prefix.
                VM.EigeneProjektInfo = GetPrjInfoProjekt(AppSettings.Instance.PrjNr, True)

                ' ReadSetting returns Object, converted implicitly to Boolean; the section and
                ' keys are the ones CommandClose writes, so the flags carry over to the next
                ' opening.
                VM.KopiereFremd = AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereFremd", GetType(Boolean))
                VM.KopiereLohn = AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereLohn", GetType(Boolean))
                VM.KopiereMaterial = AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereMaterial", GetType(Boolean))

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub Evt_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click
            ' Setting DialogResult closes the dialog, so Closing runs next with False and skips
            ' saving.
            DialogResult = False
        End Sub


        Private Sub Evt_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
            DialogResult = True
        End Sub

#End Region

        ''' <summary>
        ''' Builds the caption for one side: project 4711 with Suchbegriff Dach gives "Ziel Projekt:
        ''' 4711 - Dach" when pbolEigenes is True and "Ursprung Projekt: 4711 - Dach" otherwise. A
        ''' lookup error or a missing project returns the matching not-found text, and an exception
        ''' is shown and leaves the empty string.
        ''' </summary>
        Public Function getPrjInfoProjekt(ByVal pstrPrjNr As String, ByVal pbolEigenes As Boolean) As String
            Dim strRet As String = String.Empty

            Try
                Dim strError As String = String.Empty
                Dim strMeldung As String = String.Empty

                Dim da = New DataAccess()
                ' The lookup runs on its own DataAccess instance, filled from the shared one, with
                ' the company number set from the shared settings.
                da.Copy(AppSettings.Instance.DataAccess)
                da.FirmenNr = AppSettings.Instance.DataAccess.FirmenNr
                'Klasse instanzieren
                Dim objPrj As IVormaske = Classes.Data.GetProjektByNr(da, pstrPrjNr, False, strError)

                ' An error text and a Nothing result lead to the same message; only the prefix
                ' depends on pbolEigenes.
                If Not String.IsNullOrEmpty(strError) Then
                    If pbolEigenes Then
                        strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden"
                    Else
                        strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden"
                    End If
                    strRet = strMeldung
                    Return strRet
                End If

                If IsNothing(objPrj) Then
                    If pbolEigenes Then
                        strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden"
                    Else
                        strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden"
                    End If

                    strRet = strMeldung
                    Return strRet
                End If

                If pbolEigenes Then
                    strMeldung = "Ziel Projekt: " & pstrPrjNr & " - " & objPrj.Suchbegriff
                Else
                    strMeldung = "Ursprung Projekt: " & pstrPrjNr & " - " & objPrj.Suchbegriff
                End If

                strRet = strMeldung

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

            Return strRet
        End Function

        Private Sub TelerikThemeEinstellen(pstrTheme As String)
            ' Telerik-Theme
            Dim pathsResourceName As New List(Of String) From {
            "System.Windows",
            "Telerik.Windows.Controls",
            "Telerik.Windows.Controls.Input",
            "Telerik.Windows.Controls.GridView",
            "Telerik.Windows.Controls.Navigation"
            }

            ' Applies the theme to the application-wide resources, so it affects every window, not
            ' only this one.
            TelerikThemeHelper.SetTheme(My.Application.Resources, pstrTheme, pathsResourceName)
        End Sub


        ''' <summary>
        ''' Parses the file at VM.DateiPfad into a flat list of caption, value and unit rows in four
        ''' groups: areas in m², object counts without a unit, and flat and steep roof lengths in m.
        ''' Each group opens with a heading row that has an empty value and unit, and an all-empty
        ''' row separates the groups. A missing section in the parsed object throws, and the search
        ''' handler reports it.
        ''' </summary>
        Private Sub ImportDroneData()
            Dim renralioFile As RenralioFile = DrohnenJSONParser.parse(VM.DateiPfad)

            VM.KundenAdresse = renralioFile.address

            Dim lstWerte As New List(Of DrohnenDaten)

            lstWerte.Add(CreateDrohnenDaten("Flächen", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Gesamte Dachfläche", renralioFile.areas.totalRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Flachdachbereich", renralioFile.areas.flatRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Steildachfläche", renralioFile.areas.steepRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Gaube Dachfläche", renralioFile.areas.dormerRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Gaube Vorderer Bereich", renralioFile.areas.dormerFrontArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Wandfläche", renralioFile.areas.wallSurfaceArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Gesamte Flachdachfläche", renralioFile.areas.totalFlatRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Gesamt Steildachfläche", renralioFile.areas.totalSteepRoofArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Flachdachfläche", renralioFile.areas.flatRoofSurfaceArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Abgewinkelte Brüstungsfläche", renralioFile.areas.angledParapetWallArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Andere Flachdachfläche", renralioFile.areas.otherFlatRoofSurfaceArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Andere Steildachfläche", renralioFile.areas.otherSteepRoofSurfacesArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Attikafläche", renralioFile.areas.attikaSurfaceArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("Dachgaubenstütze", renralioFile.areas.dormerStringerArea, "m²"))
            lstWerte.Add(CreateDrohnenDaten("", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Objekte", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Lüftungsrohre", renralioFile.amountOfObjects.amountOfVents, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Treppen", renralioFile.amountOfObjects.amountOfStairs, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Fenster", renralioFile.amountOfObjects.amountOfWindows, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Antennen", renralioFile.amountOfObjects.amountOfAntennas, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Schornsteine", renralioFile.amountOfObjects.amountOfChimneys, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Fallrohre", renralioFile.amountOfObjects.amountOfDownspouts, ""))
            lstWerte.Add(CreateDrohnenDaten("Menge der Schneefanggitter", renralioFile.amountOfObjects.amountOfSnowguards, ""))
            lstWerte.Add(CreateDrohnenDaten("", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Flachdachlängen", "", ""))
            ' Captions are not unique: "Traufe" occurs in both length groups and "Andere" three
            ' times, so looking a row up by Key alone finds several matches.
            lstWerte.Add(CreateDrohnenDaten("Traufe", renralioFile.totalLengthsFlatRoof.eaves, "m"))
            lstWerte.Add(CreateDrohnenDaten("Andere", renralioFile.totalLengthsFlatRoof.others, "m"))
            lstWerte.Add(CreateDrohnenDaten("Geländer", renralioFile.totalLengthsFlatRoof.railings, "m"))
            lstWerte.Add(CreateDrohnenDaten("Dachkanten", renralioFile.totalLengthsFlatRoof.roofEdges, "m"))
            lstWerte.Add(CreateDrohnenDaten("Innen-Attikas", renralioFile.totalLengthsFlatRoof.innerAttikas, "m"))
            lstWerte.Add(CreateDrohnenDaten("Außen-Attikas", renralioFile.totalLengthsFlatRoof.outerAttikas, "m"))
            lstWerte.Add(CreateDrohnenDaten("Andere", renralioFile.totalLengthsFlatRoof.otherSurfaces, "m"))
            lstWerte.Add(CreateDrohnenDaten("Wandanschlüsse", renralioFile.totalLengthsFlatRoof.wallConnections, "m"))
            lstWerte.Add(CreateDrohnenDaten("Attikaanschlüsse", renralioFile.totalLengthsFlatRoof.attikaConnections, "m"))
            lstWerte.Add(CreateDrohnenDaten("", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Steildachlängen", "", ""))
            lstWerte.Add(CreateDrohnenDaten("Vorsprünge", renralioFile.totalLengthsSteepRoof.hips, "m"))
            lstWerte.Add(CreateDrohnenDaten("Traufe", renralioFile.totalLengthsSteepRoof.eaves, "m"))
            lstWerte.Add(CreateDrohnenDaten("Ortgang", renralioFile.totalLengthsSteepRoof.rakes, "m"))
            lstWerte.Add(CreateDrohnenDaten("Dachbruch", renralioFile.totalLengthsSteepRoof.breaks, "m"))
            lstWerte.Add(CreateDrohnenDaten("Verfallung", renralioFile.totalLengthsSteepRoof.decays, "m"))
            lstWerte.Add(CreateDrohnenDaten("Andere", renralioFile.totalLengthsSteepRoof.others, "m"))
            lstWerte.Add(CreateDrohnenDaten("First", renralioFile.totalLengthsSteepRoof.ridges, "m"))
            lstWerte.Add(CreateDrohnenDaten("Treppen", renralioFile.totalLengthsSteepRoof.stairs, "m"))
            lstWerte.Add(CreateDrohnenDaten("Sparrenlänge", renralioFile.totalLengthsSteepRoof.rafters, "m"))
            lstWerte.Add(CreateDrohnenDaten("Kehle", renralioFile.totalLengthsSteepRoof.valleys, "m"))
            lstWerte.Add(CreateDrohnenDaten("Fenster", renralioFile.totalLengthsSteepRoof.windows, "m"))
            lstWerte.Add(CreateDrohnenDaten("Kaminanschluss", renralioFile.totalLengthsSteepRoof.chimneys, "m"))
            lstWerte.Add(CreateDrohnenDaten("Schneefanggitter", renralioFile.totalLengthsSteepRoof.snowguards, "m"))

            VM.DatenWerteViewModel.DrohnenDaten = New ObjectModel.ObservableCollection(Of DrohnenDaten)(lstWerte)
        End Sub

        Private Function CreateDrohnenDaten(caption As String, data As Object, unit As String) As DrohnenDaten
            ' Every value becomes text through ToString, so a Nothing value throws
            ' NullReferenceException; the empty strings of heading and separator rows pass through
            ' unchanged.
            Return New DrohnenDaten With {.Key = caption, .Value = data.ToString(), .Unit = unit}
        End Function
    End Class

End Namespace
