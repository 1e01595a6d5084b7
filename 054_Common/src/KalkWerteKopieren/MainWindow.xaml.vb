' Runs a window that copies calculation values from a foreign project's positions onto the
' positions of the current project. On Loaded it makes a MainWindowViewModel the DataContext. It
' then loads both position lists through ProjektPositionRepository, sorts them by LfdNr and wraps
' them in ProjektPositionenViewModel with the configured colours. It also fills the info lines and
' reads three copy options from the user settings. The search button swaps in another project's
' positions as the foreign side, and the copy button hands the work to the view model. Closing
' calls VM.CommandClose only when OK was pressed, or when the user answers Yes to the save prompt.
Imports System.ComponentModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace KalkWerteKopieren
Public Class MainWindow

#Region "Properties"

    ''' <summary>
    ''' Created on the first search and then reused for every later search in this window.
    ''' </summary>
    Private _SuchmaskenService As Classes.SuchMaskenService = Nothing
    ''' <summary>
    ''' Casts DataContext, which is Nothing until Loaded has set it, so every VM access before that
    ''' point fails.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            Return DataContext
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Event-Methoden"

    Private Sub Evt_btnCopy_Click(sender As Object, e As RoutedEventArgs) Handles btnCopy.Click

        ' Kalkulationswerte Fremd auf Eigene Positionen übertragen
        VM.CommandConfirm()

    End Sub

    ''' <summary>
    ''' Lets the user pick a project and loads its positions, sorted by LfdNr, as the foreign side;
    ''' an empty search result changes nothing.
    ''' </summary>
    Private Sub Evt_btnSuche_Click(sender As Object, e As RoutedEventArgs) Handles btnSuche.Click

        Try
            If IsNothing(_SuchmaskenService) Then
                _SuchmaskenService = New Classes.SuchMaskenService(Classes.AppSettings.Instance.DataAccess, Classes.AppSettings.Instance.TelerikTheme)
            End If

            Dim strError As String = String.Empty
            Dim strPrjNr As String = _SuchmaskenService.ProjektSuche(Classes.AppSettings.Instance.BenutzerNr, strError)

            ' An error text from the search aborts with a message before any list is touched.
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler bei der Projekt-Suche"
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Return
            Else
                If Not String.IsNullOrEmpty(strPrjNr) Then
                    ' Drops the first character of the search result; a result of one character
                    ' leaves an empty project number for the lookup.
                    strPrjNr = strPrjNr.Substring(1)

                    Dim RepoProjektPositionen As New Common.VB.Data.Repositories.ProjektPositionRepository(Classes.AppSettings.Instance.DataAccess)
                    Dim FremdePPListeSortiert As New List(Of Common.VB.Data.Entities.ProjektPosition)
                    Dim objFremdeProjektPositionen As List(Of Common.VB.Data.Entities.ProjektPosition) = RepoProjektPositionen.GetListByPrjNr(strPrjNr, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        Dim strMsg As String = "Fehler beim Laden der Projektpositionen"
                        CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Return
                    End If

                    ' Liste sortieren
                    FremdePPListeSortiert = objFremdeProjektPositionen.OrderBy(Function(p) p.LfdNr).ToList

                    ' Only the foreign list and its info line are updated; the own list and
                    ' VonNachListen stay as they are.
                    VM.FremdProjektPositionen.ProjektPositionenAktualisieren(FremdePPListeSortiert)
                    VM.FremdProjektInfo = getPrjInfoProjekt(strPrjNr, False)
                End If
            End If

        Catch ex As Exception
            ' Any exception is shown and the window stays open with its previous contents.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The close is never cancelled. Answering No, or closing without a selection on both sides,
    ''' closes the window without calling CommandClose.
    ''' </summary>
    Private Sub Evt_MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        Dim bolConfirm As Boolean = False

        ' A DialogResult with no value means the window was closed without the OK or Cancel
        ' button, so the user is asked instead.
        If Not DialogResult.HasValue Then
            ' The prompt appears only when items are selected on both sides; otherwise nothing is
            ' saved.
            If VM.FremdProjektPositionen.ItemsSelected And VM.EigeneProjektPositionen.ItemsSelected Then
                Dim intResult As MessageBoxResult = MessageBox.Show("Wollen Sie wirklich speichern?", "Kalkulationswerte übernehmen", MessageBoxButton.YesNo)
                If intResult = MessageBoxResult.Yes Then
                    bolConfirm = True
                End If
            End If
        Else
            ' OK gives True and Cancel gives False, so only OK confirms here without a prompt.
            bolConfirm = DialogResult
        End If

        If bolConfirm Then
            VM.CommandClose()
        End If

    End Sub

    Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try
            ' Must come first, because every VM access below goes through DataContext.
            Me.DataContext = New ViewModels.MainWindowViewModel
            TelerikThemeEinstellen(Classes.AppSettings.Instance.TelerikTheme)

            Dim strError As String = String.Empty

            ' PP des eigenen Projektes holen
            Dim RepoProjektPositionen As New Common.VB.Data.Repositories.ProjektPositionRepository(Classes.AppSettings.Instance.DataAccess)
            Dim listEigenePP_Sortiert As New List(Of Common.VB.Data.Entities.ProjektPosition)
            Dim listEigenePP As List(Of Common.VB.Data.Entities.ProjektPosition) = RepoProjektPositionen.GetListByPrjNrVariante(Classes.AppSettings.Instance.PrjNr, Classes.AppSettings.Instance.VariantenNr, strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler beim Laden der Projektpositionen"
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                ' Setting DialogResult closes the window, and the Closing handler then sees False
                ' and skips CommandClose.
                Me.DialogResult = False
                Return
            End If

            ' Liste sortieren
            listEigenePP_Sortiert = listEigenePP.OrderBy(Function(p) p.LfdNr).ToList

            ' PP des fremden Projektes holen
            Dim listFremdePP_Sortiert As New List(Of Common.VB.Data.Entities.ProjektPosition)
            ' Uses the same project number and variant as the own list, so the foreign side starts
            ' with the own project's positions until a search replaces them.
            Dim listFremdePP As List(Of Common.VB.Data.Entities.ProjektPosition) = RepoProjektPositionen.GetListByPrjNrVariante(Classes.AppSettings.Instance.PrjNr, Classes.AppSettings.Instance.VariantenNr, strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler beim Laden der Projektpositionen"
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details:", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Me.DialogResult = False
                Return
            End If

            ' Liste sortieren
            listFremdePP_Sortiert = listFremdePP.OrderBy(Function(p) p.LfdNr).ToList

            'Positionsarten und deren Farben holen.
            Dim colFarben As New Common.VB.Classes.PositionsFarben()
            ' The new PositionsFarben object made above is replaced at once by the configured one.
            colFarben = Classes.AppSettings.Instance.Konfig.PositionsFarben

            ' Pfad zur Serialisierungsdatei holen
            VM.XMLDateiPfad = Classes.AppSettings.Instance.XMLDateiPfad

            'DataContext des Hauptfensters mit Listen der Projektpositionen füllen.
            VM.EigeneProjektPositionen = New ViewModels.ProjektPositionenViewModel(listEigenePP_Sortiert, colFarben, False)
            ' The third argument is False for the own list and True for the foreign one; both
            ' lists share the same colours.
            VM.FremdProjektPositionen = New ViewModels.ProjektPositionenViewModel(listFremdePP_Sortiert, colFarben, True)

            ' Von/Nach-Zuweisungsliste erzeugen
            VM.VonNachListen = New List(Of Classes.VonNachListenKlasse)

            ' Infozeilen für Eigenes und Fremdes Projekt erstellen
            VM.FremdProjektInfo = getPrjInfoProjekt(Classes.AppSettings.Instance.PrjNr, False)
            VM.EigeneProjektInfo = getPrjInfoProjekt(Classes.AppSettings.Instance.PrjNr, True)

            ' Optionen aus Benuzterdatei lesen
            VM.KopiereFremd = CBool(Classes.AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereFremd", GetType(Boolean)))
            VM.KopiereLohn = CBool(Classes.AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereLohn", GetType(Boolean)))
            VM.KopiereMaterial = CBool(Classes.AppSettings.Instance.BenutzerEinstellungen.ReadSetting("KalkWerteKopieren", "KopiereMaterial", GetType(Boolean)))

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the window and triggers the Closing handler with a value of
    ''' False.
    ''' </summary>
    Private Sub Evt_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click

        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' Closes the window; the Closing handler sees True and calls CommandClose without asking.
    ''' </summary>
    Private Sub Evt_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click

        Me.DialogResult = True

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Projektdaten ermitteln und Text für InfoTextBlock zurückgeben
    ''' </summary>
    ''' <returns>String mit Ausgabetext für InfoTextBlock</returns>
    Function getPrjInfoProjekt(ByVal pstrPrjNr As String, ByVal pbolEigenes As Boolean) As String

        ' Stays as the empty string when an exception is caught and shown below.
        getPrjInfoProjekt = String.Empty

        Try
            Dim strError As String = String.Empty
            Dim strMeldung As String = String.Empty

            ' The project lookup runs on its own DataAccess instance filled from the application's
            ' settings.
            Dim objDA As New DataAccess()
            objDA.Copy(Classes.AppSettings.Instance.DataAccess)
            objDA.FirmenNr = Classes.AppSettings.Instance.DataAccess.FirmenNr ' überschreibt die Eigenschaft in der Base-Connection (auf '00000'), die es nur dort gibt

            Dim objPrj As Common.VB.Data.Entities.IVormaske = Classes.Data.GetProjektByNr(objDA, pstrPrjNr, False, strError)
            ' A lookup error and a missing project give the same not-found text, prefixed with
            ' Ziel for the own project and Ursprung for the foreign one.
            If Not String.IsNullOrEmpty(strError) Then
                If pbolEigenes Then
                    strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden"
                Else
                    strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden"
                End If
                Return strMeldung
            End If

            If IsNothing(objPrj) Then
                If pbolEigenes Then
                    strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden"
                Else
                    strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden"
                End If
                Return strMeldung
            End If

            ' For example, number 4711 with Suchbegriff Neubau and pbolEigenes True gives "Ziel
            ' Projekt: 4711 - Neubau".
            If pbolEigenes Then
                strMeldung = "Ziel Projekt: " & pstrPrjNr & " - " & objPrj.Suchbegriff
            Else
                strMeldung = "Ursprung Projekt: " & pstrPrjNr & " - " & objPrj.Suchbegriff
            End If

            Return strMeldung

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    Private Sub TelerikThemeEinstellen(pstrTheme As String)

        Dim listTelerikAssemblies As New List(Of String) From {
            "System.Windows",
            "Telerik.Windows.Controls",
            "Telerik.Windows.Controls.Input",
            "Telerik.Windows.Controls.GridView",
            "Telerik.Windows.Controls.Navigation"
        }

        ' The theme goes into the application-wide resources for the listed assemblies, so it also
        ' affects every other window of the application.
        TelerikThemeHelper.SetTheme(My.Application.Resources, pstrTheme, listTelerikAssemblies)

    End Sub


#End Region

#End Region

End Class
End Namespace
