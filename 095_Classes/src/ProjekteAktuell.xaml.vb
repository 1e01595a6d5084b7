' Shows the company's ongoing projects in a Telerik grid that is bound to the shared list
' AppSettings.ProjekteAkt. The OK button and the Main.SetProjekteAktuellData event both call
' GetData and then SetItemSource. GetData loads project records whose status lies in the
' order-to-completion range, or builds demo rows instead. It then filters them by the Bauleiter
' and Projektart combo boxes, runs ProjektAuswerter on them, and drops projects that have neither
' actual hours nor wage values. Closing either combo box or raising Main.MandantenWechsel unbinds
' the grid, so the user must press OK again to load fresh results. Printing first re-sorts the
' shared list by the grid's first sort column, and a context menu reads and writes the selected
' project's stored status through PrjVormaskeRepository.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media.Animation


Imports Common.VB
Imports Common.VB.Dialogs
Imports Common.VB.Extensions
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Classes.DataClasses



''' <summary>
''' User control whose grid, filter combos, print dropdown and status context menu all share one
''' state: AppSettings.ProjekteAkt.
''' </summary>
Public Class ProjekteAktuell
    Inherits UserControl

#Region "Member"

    ' Enumerator für die Prj-Status

    Private Enum PrjStatus
        ''' <summary>
        ''' Values are implicit and sequential, from Abbrechen = 0 up to Absage = 15. Menu item Tags
        ''' hold these numbers as text, for example Tag "4" is Angebot.
        ''' </summary>
        Abbrechen = 0
        Erfassung
        ErfassungBeendet
        Anfrage
        Angebot
        Auftragsbestätigung
        Arbeitsvorbereitung
        Arbeitsauftrag
        InBearbeitung
        Lieferschein
        Aufmass
        Teilrechnung
        ArbeitenAbgeschlossen
        Schlussrechnung
        Gutschrift
        Absage
    End Enum

#End Region       'Member

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Events"

    ''' <summary>
    ''' Loaded subscribes RefreshData to Main.SetProjekteAktuellData, so other parts of the program
    ''' can make this view reload and rebind. The Unloaded handler below undoes this subscription.
    ''' </summary>
    Private Sub Event_ProjekteAktuell_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            InitControls()

            AddHandler Main.SetProjekteAktuellData, AddressOf RefreshData

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Unsubscribing here stops refresh requests from reaching the control after it leaves the
    ''' visual tree. It also prevents a second subscription when Loaded fires again.
    ''' </summary>
    Private Sub Event_ProjekteAktuell_UnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        Try

            RemoveHandler Main.SetProjekteAktuellData, AddressOf RefreshData

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Toggles the three detail columns for 'Nachkalkulation Erbracht' together, then derives the
    ''' summary column and the button label from their new state.
    ''' </summary>
    Private Sub Event_radbtnDetail_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            '// die 3 Spalten der Detailierung um 'Nachkalkulation Erbracht' ausblenden/einblenden!
            radgrdcolNachKaErbrachtLohn.IsVisible = Not radgrdcolNachKaErbrachtLohn.IsVisible
            radgrdcolNachKaErbrachtMaterial.IsVisible = Not radgrdcolNachKaErbrachtMaterial.IsVisible
            radgrdcolNachKaErbrachtFremdleistung.IsVisible = Not radgrdcolNachKaErbrachtFremdleistung.IsVisible
            ' The summary column is visible exactly when the three details are not all visible.
            ' For example, if all three were hidden, after the toggle they are all shown, the
            ' summary column hides, and the label reads "ausblenden".
            radgrdcolNachKaErbracht.IsVisible = Not (radgrdcolNachKaErbrachtLohn.IsVisible And radgrdcolNachKaErbrachtMaterial.IsVisible And radgrdcolNachKaErbrachtFremdleistung.IsVisible)
            lblDetailsNachKaErbracht.Content = If((radgrdcolNachKaErbrachtLohn.IsVisible And radgrdcolNachKaErbrachtMaterial.IsVisible And radgrdcolNachKaErbrachtFremdleistung.IsVisible), "ausblenden", "anzeigen")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_radbtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            ' Only a RadButton sender proceeds; any other sender returns silently.
            If Not TypeOf sender Is RadButton Then Exit Sub

            ' The cast assumes ItemsSource is a List(Of DataClasses.Projektauswertung). SetItemSource only
            ' ever assigns AppSettings.ProjekteAkt or Nothing.
            If IsNothing(radgrdProjekteAktuell.ItemsSource) OrElse CType(radgrdProjekteAktuell.ItemsSource, List(Of DataClasses.Projektauswertung)).Count = 0 Then
                ' Shown when the grid is unbound, as after ClearContent, or bound to an empty
                ' list. In those cases the export is skipped.
                CdMsgBox.ShowMsg("Es liegen keine Daten für den (Excel-)Datenexport vor." & vbNewLine & "Bitte rufen Sie zunächst die gewünschten Daten ab und versuchen es anschließend erneut.", "keine Daten für den Export...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Exit Sub
            End If

            ' The success message appears only when Export returns True. A False result returns
            ' without any message from this handler.
            If Classes.ExportDataGrid.Export(radgrdProjekteAktuell, False, True, False, True) Then
                CdMsgBox.ShowMsg("Der Export wurde erfolgreich abgeschlossen.", "Export-Info...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' One handler serves both filter combos. GetData reads their selections only when it runs, so
    ''' clearing the grid here stops rows filtered by the old selection from staying on screen.
    ''' </summary>
    Private Sub Event_radcboBauleiterProjektart_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles radcboBauleiter.DropDownClosed, radcboProjektart.DropDownClosed
        Try
            '// alle gefüllten Elemente löschen!
            Call ClearContent()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' GetData must run before SetItemSource. GetData replaces AppSettings.ProjekteAkt with new
    ''' list objects, and SetItemSource binds whichever list that property holds at that moment.
    ''' </summary>
    Private Sub Event_radbtnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Call GetData()
            Call SetItemSource()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub



    ''' <summary>
    ''' PreviewMouseDown handles both print entries. The dropdown is closed first so it does not
    ''' stay open over the print process.
    ''' </summary>
    Private Sub Event_radlstitmDruckenAktPrj_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles radlstitmDruckenAktPrjTab.PreviewMouseDown, radlstitmDruckenAktPrjBuch.PreviewMouseDown
        Try
            raddrpDrucken.IsOpen = False

            ' True only for the 'Buch' entry; the 'Tab' entry passes False to the printer.
            Dim bolBuch As Boolean = sender Is radlstitmDruckenAktPrjBuch

            Dim retAuswList As List(Of DataClasses.Projektauswertung)

            Dim rgrdSortCol As SortDescriptorCollection = radgrdProjekteAktuell.SortDescriptors

            ' Only the first sort descriptor counts. With no sorting applied, the shared list is
            ' printed in its current order.
            If rgrdSortCol.Count > 0 Then
                Dim rgrdSortDesc As Telerik.Windows.Controls.GridView.ColumnSortDescriptor = CType(rgrdSortCol(0), Telerik.Windows.Controls.GridView.ColumnSortDescriptor)

                Dim sort As ListSortDirection
                sort = rgrdSortDesc.SortDirection
                ' The sort field is the Member of the column's filter descriptor, which is the
                ' bound property name. SortProjAktList matches it against its cases without regard
                ' to case.
                Dim strFieldName As String = CType(CType(rgrdSortDesc.Column, GridViewDataColumn).ColumnFilterDescriptor, Telerik.Windows.Controls.GridView.MemberColumnFilterDescriptor).Member

                retAuswList = SortProjAktList(strFieldName, rgrdSortDesc.SortDirection)
                ' The sorted copy replaces the shared list, so the printout below uses the same
                ' order as the grid's primary sort.
                AppSettings.ProjekteAkt = retAuswList
            End If

            Drucken.LaufendeProjekteDrucken(bolBuch, AppSettings.ProjekteAkt)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Returns a new list ordered by the named Projektauswertung property using LINQ OrderBy or
    ''' OrderByDescending, which keep equal keys in their original order. Any direction other than
    ''' Ascending sorts descending. An unknown field name or an exception falls through to return
    ''' Nothing.
    ''' </summary>
    Public Function SortProjAktList(ByVal pstrFieldName As String, ByVal pSortDir As System.ComponentModel.ListSortDirection) As List(Of DataClasses.Projektauswertung)
        Try
            ' Upper-casing lets "PrjNr", "prjnr" and "PRJNR" all reach the same case.
            Select Case pstrFieldName.ToUpper

                Case "PRJNR"       ' ok
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.PrjNr).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.PrjNr).ToList
                    End Select

                Case "SUCHBEGRIFF"       ' ok
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Suchbegriff).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Suchbegriff).ToList
                    End Select

                Case "STUNDENPLAN"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.StundenPlan).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.StundenPlan).ToList
                    End Select

                Case "STUNDENIST"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.StundenIst).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.StundenIst).ToList
                    End Select

                Case "STUNDENREST"       ' ok
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.StundenRest).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.StundenRest).ToList
                    End Select

                Case "LOHNWERTE"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Lohnwerte).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Lohnwerte).ToList
                    End Select

                Case "KOSTENKALK"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.KostenKalk).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.KostenKalk).ToList
                    End Select

                Case "ERBRACHT"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Erbracht).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Erbracht).ToList
                    End Select

                Case "OFFENERBETRAG"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.OffenerBetrag).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.OffenerBetrag).ToList
                    End Select

                Case "BERECHNET"       ' uninteressant!
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Berechnet).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Berechnet).ToList
                    End Select

                Case "BEZAHLT"       ' uninteressant!
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Bezahlt).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Bezahlt).ToList
                    End Select

                Case "RECHNUNGLETZTE"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.RechnungLetzte).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.RechnungLetzte).ToList
                    End Select

                Case "STATUS"
                    Select Case pSortDir
                        Case ListSortDirection.Ascending
                            Return AppSettings.ProjekteAkt.OrderBy(Function(f) f.Status).ToList
                        Case Else
                            Return AppSettings.ProjekteAkt.OrderByDescending(Function(f) f.Status).ToList
                    End Select
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Rewrites the help text on every opening. The three points describe the rules GetData
    ''' applies: the status filter, then removing projects with no actual hours and no wage values.
    ''' </summary>
    Private Sub Event_raddrpInfo_DropDownOpening(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            txbInfo.Text = "es werden Projekte berücksichtigt für die ein Auftrag vorliegt und die begonnen wurden:" & vbNewLine &
                            "a) Projekte-Status min. Auftragsbestätigung." & vbNewLine &
                            "b) Projekte entweder mit Ist-Mengen (Aufmaß), oder " & vbNewLine &
                            "c) Projekte mit Lohnwerten (Nachkalkulation)."

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the selected project's stored status from the clicked menu item. The item's Tag carries
    ''' a PrjStatus number.
    ''' </summary>
    Private Sub Event_radmnuitmPrjStatus_Click(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not TypeOf sender Is RadMenuItem Then Exit Sub

            ' Without a selected grid row there is no project number to update.
            If IsNothing(radgrdProjekteAktuell.SelectedItem) Then Exit Sub

            Dim clsPrjAusw As DataClasses.Projektauswertung = CType(radgrdProjekteAktuell.SelectedItem, DataClasses.Projektauswertung)

            Dim intStatusId As Integer
            ' A Tag that is not an integer leaves the status unchanged.
            If Integer.TryParse(Convert.ToString(CType(sender, RadMenuItem).Tag), intStatusId) Then

                ' found Status name 
                Dim mstrStatusKey As String = String.Empty

                ' intStatusId is compared with the enum values directly. For example, Tag "13"
                ' picks Schlussrechnung and writes "Schlußrechnung gedruckt".
                Select Case intStatusId

                    Case PrjStatus.Abbrechen
                        ' Abbrechen (0) is the cancel entry and writes nothing.
                        Exit Sub

                    Case PrjStatus.Absage
                        mstrStatusKey = "Absage"

                    Case PrjStatus.Anfrage
                        mstrStatusKey = "Anfrage"

                    Case PrjStatus.Angebot
                        mstrStatusKey = "Angebot gedruckt"

                    Case PrjStatus.ArbeitenAbgeschlossen
                        mstrStatusKey = "Arbeiten abgeschlossen"

                    Case PrjStatus.Arbeitsauftrag
                        mstrStatusKey = "Arbeitsauftrag gedruckt"

                    Case PrjStatus.Arbeitsvorbereitung
                        mstrStatusKey = "Arbeitsvorbereitung"

                    Case PrjStatus.Aufmass
                        mstrStatusKey = "Aufmaß"

                    Case PrjStatus.Auftragsbestätigung
                        mstrStatusKey = "Auftragsbestätigung gedruckt"

                    Case PrjStatus.Erfassung
                        mstrStatusKey = "Erfassung"

                    Case PrjStatus.ErfassungBeendet
                        mstrStatusKey = "Erfassung beendet"

                    Case PrjStatus.Gutschrift
                        mstrStatusKey = "Gutschrift gedruckt"

                    Case PrjStatus.InBearbeitung
                        mstrStatusKey = "in Bearbeitung"

                    Case PrjStatus.Lieferschein
                        mstrStatusKey = "Lieferschein gedruckt"

                    Case PrjStatus.Schlussrechnung
                        mstrStatusKey = "Schlußrechnung gedruckt"

                    Case PrjStatus.Teilrechnung
                        mstrStatusKey = "Teilrechnung gedruckt"

                End Select

                ' A number outside 1 to 15 leaves the key empty, so no database access happens.
                If Not String.IsNullOrEmpty(mstrStatusKey) Then
                    Dim prjVormaskeRepository As New PrjVormaskeRepository(Application.DataAccess)
                    Dim strMessage = String.Empty
                    ' The record is looked up by PrjNr. When GetData loaded the row, PrjNr was
                    ' filled from the record's PrjRepNr.
                    Dim vm = prjVormaskeRepository.GetByPrjNr(clsPrjAusw.PrjNr, strMessage)
                    If Not IsNothing(vm) Then
                        ' Writes only when the text differs. A stored status with a "|" suffix
                        ' never equals the bare key, so it is replaced by the key alone.
                        If vm.Status <> mstrStatusKey Then
                            vm.Status = mstrStatusKey
                            strMessage = String.Empty
                            prjVormaskeRepository.Update(vm, strMessage)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Each time the menu opens, all items are unchecked, and then the item matching the selected
    ''' project's stored status is checked. If the record is not found, everything stays unchecked.
    ''' </summary>
    Private Sub Event_radconmnuPrjStatus_Opening(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs) Handles radconmnuPrjStatus.Opening
        Try
            If Not TypeOf sender Is RadContextMenu Then Exit Sub
            If IsNothing(radgrdProjekteAktuell.SelectedItem) Then Exit Sub

            ' clear all projekt states
            For Each objOneStatus In radconmnuPrjStatus.Items

                If TypeOf objOneStatus Is RadMenuItem Then
                    CType(objOneStatus, RadMenuItem).IsChecked = False
                End If

            Next

            Dim clsPrjAusw As DataClasses.Projektauswertung = CType(radgrdProjekteAktuell.SelectedItem, DataClasses.Projektauswertung)

            Dim prjVormaskeRepository As New PrjVormaskeRepository(Application.DataAccess)
            Dim strMessage = String.Empty
            Dim vm = prjVormaskeRepository.GetByPrjNr(clsPrjAusw.PrjNr, strMessage)
            If Not IsNothing(vm) Then

                Dim actState As String = vm.Status
                ' Select Case True runs the first Case whose Contains test is True. Using Contains
                ' lets a status with extra text, such as a "|" suffix, still match.
                Select Case True

                    Case actState.Contains("Absage")
                        radmnuitmPrjStatusAbsage.IsChecked = True

                    Case actState.Contains("Anfrage")
                        radmnuitmPrjStatusAnfrage.IsChecked = True

                    Case actState.Contains("Angebot gedruckt")
                        radmnuitmPrjStatusAngebot.IsChecked = True

                    Case actState.Contains("Arbeiten abgeschlossen")
                        radmnuitmPrjStatusArbeitenAbgeschlossen.IsChecked = True

                    Case actState.Contains("Arbeitsauftrag gedruckt")
                        radmnuitmPrjStatusArbeitsauftrag.IsChecked = True

                    Case actState.Contains("Arbeitsvorbereitung")
                        radmnuitmPrjStatusArbeitsvorbereitung.IsChecked = True

                    Case actState.Contains("Aufmaß")
                        radmnuitmPrjStatusAufmass.IsChecked = True

                    Case actState.Contains("Auftragsbestätigung gedruckt")
                        radmnuitmPrjStatusAuftragsbestätigung.IsChecked = True

                    ' This Case must come before the plain "Erfassung" check, because "Erfassung
                    ' beendet" contains "Erfassung" and would otherwise check the wrong item.
                    Case actState.Contains("Erfassung beendet")
                        radmnuitmPrjStatusErfassungBeendet.IsChecked = True

                    Case actState.Contains("Erfassung")
                        radmnuitmPrjStatusErfassung.IsChecked = True

                    Case actState.Contains("Gutschrift gedruckt")
                        radmnuitmPrjStatusGutschrift.IsChecked = True

                    Case actState.Contains("in Bearbeitung")
                        radmnuitmPrjStatusInBearbeitung.IsChecked = True

                    Case actState.Contains("Lieferschein gedruckt")
                        radmnuitmPrjStatusLieferschein.IsChecked = True

                    Case actState.Contains("Schlußrechnung gedruckt")
                        radmnuitmPrjStatusSchlussrechnung.IsChecked = True

                    Case actState.Contains("Teilrechnung gedruckt")
                        radmnuitmPrjStatusTeilrechnung.IsChecked = True

                End Select

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region       'Events


#Region "Methods"

    ''' <summary>
    ''' Unbinds the grid but keeps the combo boxes bound, so the user can change filters and reload
    ''' with OK.
    ''' </summary>
    Private Sub ClearContent()
        Try
            '// alle gefüllten Elemente löschen!
            Call SetItemSource(pbolNoBinding:=True)


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Signature matches the Main.SetProjekteAktuellData event; it performs the same reload as the
    ''' OK button.
    ''' </summary>
    Private Sub RefreshData(ByVal sender As Object, ByVal e As EventArgs)

        Try

            Call GetData()
            Call SetItemSource()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds AppSettings.ProjekteAkt from the database, or from demo data, and applies the combo
    ''' filters and the evaluation. It never binds the grid; the caller does that afterwards.
    ''' </summary>
    Private Sub GetData()
        Try

            '// Liste leeren, um Neufüllung vornehmen zu können!
            AppSettings.ProjekteAkt = New List(Of DataClasses.Projektauswertung)

            ' The demo path returns before the combo filters, the evaluation and the removal step,
            ' so demo rows are never filtered.
            If AppSettings.DemoModus Then
                Call GetDataDemo()
                Exit Sub
            End If

            Dim mErrMsg As String = String.Empty
            Dim mDictSqlParams As New Dictionary(Of String, Object)
            mDictSqlParams.Clear()

            Dim prjVormaskeRepository As New PrjVormaskeRepository(Application.DataAccess)

            '// alle Projekte mit dem Status ab 'Auftragsbestätigung gedruckt' holen...
            Dim lstStateKey As New List(Of String)

            ' The eight keys are the statuses for enum values 5 (Auftragsbestätigung) through 12
            ' (ArbeitenAbgeschlossen). Schlussrechnung, Gutschrift, Absage and the earlier stages
            ' are left out. Each key is wrapped in %, the SQL LIKE wildcard.
            lstStateKey.Add("%Auftragsbestätigung gedruckt%")
            lstStateKey.Add("%Arbeitsvorbereitung%")
            lstStateKey.Add("%Arbeitsauftrag gedruckt%")
            lstStateKey.Add("%in Bearbeitung%")
            lstStateKey.Add("%Lieferschein gedruckt%")
            lstStateKey.Add("%Aufmaß%")
            lstStateKey.Add("%Teilrechnung gedruckt%")
            lstStateKey.Add("%Arbeiten abgeschlossen%")

            Dim mLst As List(Of PrjVormaske) = prjVormaskeRepository.GetListByStatus(lstStateKey, mErrMsg, Nothing)

            ' On a load error, the user sees the message and the list stays empty; the caller's
            ' SetItemSource then binds that empty list.
            If Not String.IsNullOrEmpty(mErrMsg) Then
                MessageBox.Show("Fehler beim Laden der Projekt-Daten." & vbNewLine & mErrMsg, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                AppSettings.ProjekteAkt = New List(Of DataClasses.Projektauswertung)
                Exit Sub
            End If

            If mLst.Count > 0 Then

                Dim strStatus As String

                For Each A As PrjVormaske In mLst

                    strStatus = A.Status

                    If Not String.IsNullOrEmpty(strStatus) Then
                        ' Keeps only the text before the first "|". For example, "in
                        ' Bearbeitung|x" becomes "in Bearbeitung"; a status without "|" is kept
                        ' whole.
                        If strStatus.IndexOf("|") >= 0 Then
                            strStatus = strStatus.Substring(0, strStatus.IndexOf("|"))
                        End If
                    End If

                    ' Maps record fields to grid fields: PrjRepNr becomes PrjNr, and
                    ' Sachbearbeiter becomes Bauleiter.
                    AppSettings.ProjekteAkt.Add(New DataClasses.Projektauswertung() With {.PrjNr = A.PrjRepNr, .Suchbegriff = A.Suchbegriff, .Status = strStatus, .Bauleiter = A.Sachbearbeiter, .Projektart = A.Projektart})

                Next

            End If

            ' Index 0 and -1 (no selection) skip this filter. Any other selection keeps only rows
            ' whose Bauleiter equals the item's ToString text exactly.
            If AppSettings.ProjekteAkt.Count > 0 AndAlso radcboBauleiter.SelectedIndex > 0 Then
                Dim strBauleiter As String = radcboBauleiter.SelectedItem.ToString
                AppSettings.ProjekteAkt = AppSettings.ProjekteAkt.FindAll(Function(fc) fc.Bauleiter = strBauleiter)
            End If

            ' Same rule as the Bauleiter filter, applied to Projektart. FindAll returns a new
            ' list, so AppSettings.ProjekteAkt again points at a fresh object.
            If AppSettings.ProjekteAkt.Count > 0 AndAlso radcboProjektart.SelectedIndex > 0 Then
                Dim strProjektart As String = radcboProjektart.SelectedItem.ToString
                AppSettings.ProjekteAkt = AppSettings.ProjekteAkt.FindAll(Function(fc) fc.Projektart = strProjektart)
            End If

            ' ProjekteAuswerten fills the evaluation values on the remaining rows. It must run
            ' before RemoveAll, which tests StundenIst and Lohnwerte.
            If AppSettings.ProjekteAkt.Count > 0 Then
                Call ProjektAuswerter.ProjekteAuswerten(AppSettings.ProjekteAkt, True)

                '// Projekte entfernen, die weder Ist-Mengen noch Nachkalk Lohn haben.
                AppSettings.ProjekteAkt.RemoveAll(Function(fc) fc.StundenIst = 0 And fc.Lohnwerte = 0)

            End If

            ' Also shown when the filters or the removal step leave nothing, not only when the
            ' query returns no rows.
            If AppSettings.ProjekteAkt.Count = 0 Then
                MessageBox.Show("es liegen aktuell keine Projekte vor.", "ermittle Projekte... ", MessageBoxButton.OK, MessageBoxImage.Information)
            End If


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Builds 15 synthetic rows: i = 1–5 are Flachdach, 6–10 Steildach, and 11–15 Fassade. Each row
    ''' gets a random status and random plan hours, actual hours and costs.
    ''' </summary>
    Private Sub GetDataDemo()
        Try
            '// Liste leeren, um Neufüllung vornehmen zu können!
            AppSettings.ProjekteAkt = New List(Of DataClasses.Projektauswertung)

            For i As Integer = 1 To 15

                Dim strPrjArt As String = String.Empty
                Dim strPrjStatus As String = String.Empty
                Dim intRan As Integer = DummyData.GetRandom(1, 4)

                Select Case i
                    Case 1 To 5
                        strPrjArt = "Flachdach"
                    Case 6 To 10
                        strPrjArt = "Steildach"
                    Case Else
                        strPrjArt = "Fassade"
                End Select

                ' Random value 1 gives "Auftragsbestätigung gedruckt", 2 gives "Arbeitsauftrag
                ' gedruckt", and any other value gives "in Bearbeitung".
                Select Case intRan
                    Case 1
                        strPrjStatus = "Auftragsbestätigung gedruckt"
                    Case 2
                        strPrjStatus = "Arbeitsauftrag gedruckt"
                    Case Else
                        strPrjStatus = "in Bearbeitung"
                End Select

                ' The project number is "1804" plus i padded to three digits, so i = 7 gives
                ' "1804007".
                Dim strPrjNr As String = "1804" & (i).ToString("000")
                Dim intNeg As Integer = DummyData.GetRandom(0, 100)

                With AppSettings.ProjekteAkt
                    .Add(New DataClasses.Projektauswertung With {.StundenPlan = DummyData.GetRandom(300, 400),
                                                    .StundenIst = DummyData.GetRandom(300, 400),
                                                    .KostenKalk = DummyData.GetRandom(40000, 60000)})

                    ' Amounts follow fixed ratios. For KostenKalk 50000, Erbracht is 15000,
                    ' Berechnet 9000 (60% of Erbracht) and Bezahlt 4500 (30% of Erbracht). .Last
                    ' is the row just added.
                    .Last.Erbracht = .Last.KostenKalk * 0.3
                    .Last.PrjNr = strPrjNr
                    .Last.Suchbegriff = strPrjArt & " (" & strPrjNr & ")"
                    .Last.Berechnet = .Last.Erbracht * 0.6
                    .Last.Bezahlt = .Last.Erbracht * 0.3
                    ' The last invoice date is today minus the random intNeg days.
                    .Last.RechnungLetzte = DateAdd(DateInterval.Day, (0 - intNeg), Date.Today)
                    .Last.Status = strPrjStatus

                End With

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Removing the handler before adding it keeps exactly one subscription to
    ''' Main.MandantenWechsel, even when Loaded fires more than once.
    ''' </summary>
    Private Sub InitControls()
        Try
            RemoveHandler Main.MandantenWechsel, AddressOf Initialize
            AddHandler Main.MandantenWechsel, AddressOf Initialize
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Rebinds both combo boxes on every call. With pbolNoBinding True, the grid is unbound;
    ''' otherwise it binds the list currently held in AppSettings.ProjekteAkt.
    ''' </summary>
    Public Sub SetItemSource(Optional ByVal pbolNoBinding As Boolean = False)
        Try
            Me.radcboBauleiter.ItemsSource = AppSettings.BauleiterVelvelor
            Me.radcboProjektart.ItemsSource = AppSettings.ProjektartVelvelor

            If pbolNoBinding Then
                Me.radgrdProjekteAktuell.ItemsSource = Nothing
            Else
                Me.radgrdProjekteAktuell.ItemsSource = AppSettings.ProjekteAkt
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' After a Main.MandantenWechsel event, the grid is unbound so the previous client's projects
    ''' are no longer shown.
    ''' </summary>
    Private Sub Initialize(ByVal sender As Object, ByVal e As EventArgs)
        Call SetItemSource(pbolNoBinding:=True)
    End Sub

#End Region       'Methods

End Class
