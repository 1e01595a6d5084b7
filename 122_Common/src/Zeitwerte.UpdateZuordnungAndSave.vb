' Part of the Zeitwerte window that runs the assignment panel for imported time records and saves
' them. When the selection in radgrdZeitwerte changes, SetZeitenZuordnung fills the employee grid
' radgrdZeiten with one MitarbeiterAuswahlViewModel per matching record, keeps that record in the
' entry's Tag, and loads the time fields. The Update…Zuordnung methods then write the panel's
' edits for wage type, employees, project, activity and remark, and times back onto those tagged
' records or onto records found by project, repair flag and time. Changes go through
' ZeitwertAktualisieren, which commits the grid edit and reruns overlap validation, while removals
' go through ZeitwertLöschen. ZeitwerteSpeichern writes current and deleted records to the import
' table, and ZeitlisteDrucken passes a list to the external WinReport program through a temporary
' XML file.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports DataObjects
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports ViewModels

Partial Public Class Zeitwerte
    Inherits Window
    Implements IViewStateManagerClient

#Region "PROPERTIES"

#End Region

#Region "GUI HELPER"

    ''' <summary>
    ''' Rebuilds the assignment panel from the current selection in radgrdZeitwerte. The panel
    ''' (grdZeiten) stays enabled only when every selected row has the first row's project number,
    ''' repair flag and calendar day. Times of day are not compared, so 08:00-12:00 and 13:00-17:00
    ''' on the same day still form one group. UpdateZeitenZuordnung calls it to reset the panel
    ''' after rejected input.
    ''' </summary>
    Private Sub SetZeitenZuordnung()
        Try
            Me.chkSelectAllMitarbeiterZeiten.IsChecked = False
            Dim blnGroupEnabled = True

            If Not IsNothing(Me.radgrdZeitwerte.SelectedItems) Then
                Dim prjNr As String = ""
                Dim reparatur As Boolean
                Dim beginn As Date
                Dim ende As Date
                Dim Datum As String = ""
                Dim ImportZeitwerteSelected As ObservableCollection(Of Object) = Me.radgrdZeitwerte.SelectedItems
                ' An empty selection disables the panel. prjNr and the other keys then keep their
                ' defaults, and the loop below does not run.
                If ImportZeitwerteSelected.Count = 0 Then
                    blnGroupEnabled = False
                Else
                    prjNr = CType(ImportZeitwerteSelected(0), ZeitwertViewModel).PrjNr
                    reparatur = CType(ImportZeitwerteSelected(0), ZeitwertViewModel).Reparatur
                    ' The day is kept as a formatted string so the group check compares dates
                    ' without their time part.
                    Datum = CType(ImportZeitwerteSelected(0), ZeitwertViewModel).Beginn.ToString("dd.MM.yyyy")
                    beginn = CType(ImportZeitwerteSelected(0), ZeitwertViewModel).Beginn
                    ende = CType(ImportZeitwerteSelected(0), ZeitwertViewModel).Ende
                End If
                ' The loop starts at 1 because index 0 supplies the reference values. The first
                ' mismatch disables the panel and ends the loop.
                For lngCount As Integer = 1 To ImportZeitwerteSelected.Count - 1
                    If CType(ImportZeitwerteSelected(lngCount), ZeitwertViewModel).PrjNr <> prjNr _
                    Or CType(ImportZeitwerteSelected(lngCount), ZeitwertViewModel).Reparatur <> reparatur _
                    Or CType(ImportZeitwerteSelected(lngCount), ZeitwertViewModel).Beginn.ToString("dd.MM.yyyy") <> Datum Then
                        blnGroupEnabled = False
                        Exit For
                    End If
                Next
                Me.grdZeiten.IsEnabled = blnGroupEnabled
                ' Before the first rebuild the grid may have no source, so MitarbeiterAuswahlListe
                ' is bound. The cast below requires the source to be a List(Of
                ' MitarbeiterAuswahlViewModel); any other type throws and lands in the catch.
                If IsNothing(Me.radgrdZeiten.ItemsSource) Then
                    Me.radgrdZeiten.ItemsSource = MitarbeiterAuswahlListe
                End If
                CType(Me.radgrdZeiten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                     s.IsSelected = False
                                                                                                 End Sub)
                ' On a mixed or empty selection the grid shows the unchecked list without a
                ' rebuild, and the time fields keep their previous values.
                If Not blnGroupEnabled Then
                    Me.radgrdZeiten.Rebind()
                    Exit Sub
                End If
                ' Times, hours and texts come from the current item (SelectedItem). In a
                ' multi-selection this need not be the first selected row, which supplied prjNr
                ' above.
                beginn = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).Beginn
                ende = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).Ende
                Dim arbeitszeitHHMM = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).ArbeitszeitHHMM
                Dim arbeitszeit = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).Arbeitszeit
                Dim prjInfo As String = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).PrjSuchbegriff.Trim
                Dim lohnartBez As String = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).LohnartBez.Trim
                Me.txbBuchungInfo.Text = "Projekt: " & prjNr & vbNewLine _
                                         & prjInfo & vbNewLine _
                                         & "Datum: " & beginn.ToString("dd.MM.yy") & vbNewLine _
                                         & "Zeit: " & beginn.ToString("HH:mm") & "-" & ende.ToString("HH:mm") _
                                         & " (" & lohnartBez & ")"

                Dim importzeitwerte As New List(Of ZeitwertViewModel)
                ' With several rows selected, exactly those rows become the employee list. With
                ' one row, the list is widened to every record with the same project, repair flag
                ' and exact begin and end, so all employees booked on that slot appear.
                If ImportZeitwerteSelected.Count > 1 Then
                    For Each importZeitwert As ZeitwertViewModel In ImportZeitwerteSelected
                        importzeitwerte.Add(importZeitwert)
                    Next
                Else
                    ' Mitarbeiterliste aufbauen zulässiger Zeiten 
                    importzeitwerte = VM.Zeitwerte.ToList.FindAll(Function(z) z.PrjNr = prjNr _
                                                                      And z.Reparatur = reparatur _
                                                                      And z.Beginn = beginn _
                                                                      And z.Ende = ende _
                                                                      )
                End If
                Dim neueMitarbeiterListe As List(Of MitarbeiterAuswahlViewModel) = New List(Of MitarbeiterAuswahlViewModel)

                ' Records whose MitarbeiterNr is not in AppSettings.MitarbeiterStamm are skipped
                ' and cannot be edited from the panel. The Tag keeps the source record, which the
                ' Update…Zuordnung methods read to know which Zeitwert to change.
                For Each ImportDatensatz In importzeitwerte
                    Dim gefundenerMitarbeiter = AppSettings.MitarbeiterStamm.Find(Function(m) m.Nummer = ImportDatensatz.MitarbeiterNr)
                    If Not IsNothing(gefundenerMitarbeiter) Then
                        Dim isSelected As Boolean = False
                        ' Only the employee of the current item starts checked. In a
                        ' multi-selection the other employees start unchecked.
                        If gefundenerMitarbeiter.Nummer = CType(Me.radgrdZeitwerte.SelectedItem, ZeitwertViewModel).MitarbeiterNr Then
                            isSelected = True
                        End If
                        Dim itemMitarbeiterAuswahl = New MitarbeiterAuswahlViewModel(gefundenerMitarbeiter)
                        itemMitarbeiterAuswahl.Tag = ImportDatensatz
                        neueMitarbeiterListe.Add(itemMitarbeiterAuswahl)
                        If isSelected Then
                            neueMitarbeiterListe(neueMitarbeiterListe.Count - 1).IsSelected = isSelected
                        End If
                    End If
                Next
                Me.radgrdZeiten.ItemsSource = neueMitarbeiterListe
                ' HasSelectionChanged is cleared on every entry after IsSelected was set above, so
                ' the new list starts with no entry flagged as changed.
                CType(Me.radgrdZeiten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s) s.HasSelectionChanged = False)
                Me.radgrdZeiten.Rebind()
                Me.radgrdZeiten.ScrollIndexIntoView(0)
                Me.radmskBeginn.Value = beginn
                Me.radmskEnde.Value = ende
                ' The decimal hours feed both the HH:mm mask, via ConvertHoursToHHMMDate, and the
                ' numeric charged-hours field.
                Dim dtDauer As Date = DateTimeFunctions.ConvertHoursToHHMMDate(arbeitszeit)
                Me.radmskStdHHMM.Value = dtDauer
                Me.radnumVerrechnet.Value = arbeitszeit
            End If
        Catch ex As Exception
            ' Any failure, such as a selected row that is not a ZeitwertViewModel, ends in an
            ' error dialog instead of reaching the caller.
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the wage type chosen in radcboLohnart on the tagged record of every entry in the passed
    ''' list, checked or not, because the caller chooses which entries to pass. Nothing happens when
    ''' no row is selected in radgrdZeitwerte. An empty combo selection is written through as
    ''' Nothing.
    ''' </summary>
    Private Sub UpdateLohnartZuordnung(pMitarbeiterList As List(Of MitarbeiterAuswahlViewModel))
        Try
            If Me.radgrdZeitwerte.SelectedItems.Count > 0 Then
                Dim lohnartSelected As DataObjects.Lohnart = CType(Me.radcboLohnart.SelectedItem, DataObjects.Lohnart)
                For Each mitarbeiterEintrag As MitarbeiterAuswahlViewModel In pMitarbeiterList
                    Dim zeitwertZuordnung As ZeitwertViewModel = CType(CType(mitarbeiterEintrag, MitarbeiterAuswahlViewModel).Tag, ZeitwertViewModel)
                    ZeitwertAktualisieren(zeitwertZuordnung, Sub(z)
                                                                 z.Lohnart = lohnartSelected
                                                             End Sub
                                              )
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Syncs the records of one slot with the checkmarks in the employee list. The slot key
    ''' (project number, repair flag, begin, end) comes from the first selected row. A checked
    ''' employee with no record on that slot gets a new one, and a checked employee who already has
    ''' one is left unchanged. An unchecked employee loses every record on that slot.
    ''' </summary>
    Private Sub UpdateMitarbeiterZuordnung(pMitarbeiterList As List(Of MitarbeiterAuswahlViewModel))
        Try
            Dim selectedItems As ObservableCollection(Of Object) = Me.radgrdZeitwerte.SelectedItems
            Dim zeitwerteToDelete As New List(Of ZeitwertViewModel)
            If selectedItems.Count > 0 Then

                Dim prjNr As String = CType(selectedItems(0), ZeitwertViewModel).PrjNr
                Dim reparatur As Boolean = CType(selectedItems(0), ZeitwertViewModel).Reparatur
                Dim beginn As Date = CType(selectedItems(0), ZeitwertViewModel).Beginn
                Dim ende As Date = CType(selectedItems(0), ZeitwertViewModel).Ende

                For Each mitarbeiterEintrag As MitarbeiterAuswahlViewModel In pMitarbeiterList
                    If mitarbeiterEintrag.IsSelected Then
                        Dim vorhandenerZeitwert As ZeitwertViewModel = VM.Zeitwerte.FirstOrDefault(Function(z) z.PrjNr = prjNr _
                                                                                            And z.Reparatur = reparatur _
                                                                                            And z.Beginn = beginn _
                                                                                            And z.Ende = ende _
                                                                                            And z.MitarbeiterNr = mitarbeiterEintrag.Model.Nummer)
                        ' The copy takes project, wage type, times, remark and activity from the
                        ' template row, but uses the new employee and that employee's working-time
                        ' group. If no group matches the employee's guid, Nothing is passed. The
                        ' copy is marked as a manual entry in the import table.
                        If IsNothing(vorhandenerZeitwert) Then
                            'neuer Mitarbeiter -- kopiere zeitwert template aus Selection

                            Dim selectedZeitwert As ZeitwertViewModel = CType(selectedItems(0), ZeitwertViewModel)

                            Dim newMitarbeiter As Common.VB.Data.Entities.Mitarbeiter = mitarbeiterEintrag.Model
                            Dim _arbeitszeitGruppe = AppSettings.ArbeitszeitGruppen.FirstOrDefault(Function(a) a.ArbeitszeitGruppenGuid = newMitarbeiter.ArbeitszeitGruppenGuid)
                            Dim zeitwertNew As New ZeitwertViewModel(New Zeitwert, selectedZeitwert.Projekt, newMitarbeiter, selectedZeitwert.Lohnart, _arbeitszeitGruppe, AppSettings.Benutzer.Name) With {
                                .Beginn = selectedZeitwert.Beginn,
                                .Ende = selectedZeitwert.Ende,
                                .Bemerkung = selectedZeitwert.Bemerkung,
                                .Tätigkeit = selectedZeitwert.Tätigkeit,
                                .ZeitwertTabelle = EnumZeitwertTabelle.Import,
                                .QuelleEnum = EnumZeitwertQuelle.Manuell
                            }
                            ' The add runs as the change action of ZeitwertAktualisieren, so the
                            ' record is already in VM.Zeitwerte when the overlap check after the
                            ' change rebuilds its list.
                            ZeitwertAktualisieren(zeitwertNew, Sub(z)
                                                                   VM.Zeitwerte.Add(z)
                                                               End Sub)
                        End If
                    Else
                        ' Matches are only collected here. Removal waits until every entry has
                        ' been handled, so the lookups for later entries still see the unchanged
                        ' collection.
                        Dim markItemsToDeleted = VM.Zeitwerte.ToList.FindAll(Function(z) z.PrjNr = prjNr _
                                                                                         And z.Reparatur = reparatur _
                                                                                         And z.Beginn = beginn _
                                                                                         And z.Ende = ende _
                                                                                         And z.MitarbeiterNr = mitarbeiterEintrag.Model.Nummer)
                        markItemsToDeleted.ForEach(Sub(z) zeitwerteToDelete.Add(z))
                    End If
                Next
                'remove Items marked for Delete
                For Each zeitwertToDelete In zeitwerteToDelete
                    ' Removal goes through ZeitwertLöschen instead of a direct Remove on
                    ' VM.Zeitwerte.
                    ZeitwertLöschen(zeitwertToDelete)
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the tagged record of every passed entry to the project in _ProjektSelected. It also
    ''' strips the runtime hints about working-time group and standard project and marks the record
    ''' as manual. Unlike the other updates it does not check the grid selection. It rebinds
    ''' radgrdZeitwerte afterwards so the grid shows the new project values.
    ''' </summary>
    Private Sub UpdateProjektZuordnung(pMitarbeiterList As List(Of MitarbeiterAuswahlViewModel))
        Try
            For Each mitarbeiterEintrag As MitarbeiterAuswahlViewModel In pMitarbeiterList
                Dim zeitwertZuordnung As ZeitwertViewModel = CType(CType(mitarbeiterEintrag, MitarbeiterAuswahlViewModel).Tag, ZeitwertViewModel)
                ZeitwertAktualisieren(zeitwertZuordnung, Sub(z)
                                                             z.Projekt = _ProjektSelected
                                                             ' Laufzeit-Hinweis auf Arbeitszeitgruppe aus ZW-Kopiervorlage entfernen
                                                             ZeitwertAufbereitung.HinweisZumArbeitszeitGruppenProjektEntfernen(z.Zeitwert)
                                                             'Laufzeit-Hinweis auf Standard-Projekt aus ZW-Kopiervorlage entfernen
                                                             ZeitwertAufbereitung.HinweisZumArbeitszeitStandardProjektEntfernen(z.Zeitwert)
                                                             z.QuelleEnum = EnumZeitwertQuelle.Manuell
                                                         End Sub
                                              )
            Next
            Me.radgrdZeitwerte.Rebind()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the trimmed remark and activity text boxes into every record that has the first
    ''' selected row's project number, repair flag and begin. The end time is not part of this key,
    ''' so records with the same start but a different end are updated too. This covers all
    ''' employees, not only the checked ones.
    ''' </summary>
    Private Sub UpdateTätigkeitZuordnung()

        Try
            Dim selectedItems As ObservableCollection(Of Object) = Me.radgrdZeitwerte.SelectedItems
            If selectedItems.Count > 0 Then
                Dim prjNr As String = CType(selectedItems(0), ZeitwertViewModel).PrjNr
                Dim reparatur As Boolean = CType(selectedItems(0), ZeitwertViewModel).Reparatur
                Dim beginn As Date = CType(selectedItems(0), ZeitwertViewModel).Beginn
                Dim ende As Date = CType(selectedItems(0), ZeitwertViewModel).Ende

                Dim markItemsToUpdate As List(Of ZeitwertViewModel) = VM.Zeitwerte.ToList.FindAll(Function(z) z.PrjNr = prjNr _
                                                                                                  And z.Reparatur = reparatur _
                                                                                                  And z.Beginn = beginn _
                                                                                                  )
                If markItemsToUpdate.Count > 0 Then

                    For Each zeitwertEintrag In markItemsToUpdate
                        ZeitwertAktualisieren(zeitwertEintrag, Sub(z)
                                                                   z.Bemerkung = txtBemerkung.Text.Trim
                                                                   z.Tätigkeit = txtTätigkeit.Text.Trim
                                                                   z.QuelleEnum = EnumZeitwertQuelle.Manuell
                                                               End Sub)
                    Next
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Applies the begin and end from the mask fields to the tagged record of every passed entry.
    ''' Each rejected input shows a message, calls SetZeitenZuordnung to refill the panel from the
    ''' selection, and focuses the field at fault. Equal begin and end are rejected as well, so
    ''' 08:00 to 08:00 fails just like 09:00 to 08:00.
    ''' </summary>
    Private Sub UpdateZeitenZuordnung(pMitarbeiterList As List(Of MitarbeiterAuswahlViewModel))

        Try

            Dim _Beginn As Date
            Dim _Ende As Date
            If Not Me.radmskBeginn.Value Is Nothing AndAlso Me.radmskBeginn.Value.HasValue Then

            Else
                MessageBox.Show("ungültiger Arbeitszeit-Beginn", "ungültige Arbeitszeit...", MessageBoxButton.OK, MessageBoxImage.Information)
                SetZeitenZuordnung()
                Me.radmskBeginn.Focus()
                Exit Sub
            End If
            If Not Me.radmskEnde.Value Is Nothing AndAlso Me.radmskEnde.Value.HasValue Then

            Else
                MessageBox.Show("ungültiges Arbeitszeit-Ende", "ungültige Arbeitszeit...", MessageBoxButton.OK, MessageBoxImage.Information)
                SetZeitenZuordnung()
                Me.radmskEnde.Focus()
                Exit Sub
            End If

            ' Both values are copied into locals once, so every record in the loop gets the same
            ' checked pair through the lambda.
            _Beginn = Me.radmskBeginn.Value.Value
            _Ende = Me.radmskEnde.Value.Value

            If _Beginn >= _Ende Then
                MessageBox.Show("Ende der Arbeitszeit liegt vor dem Beginn", "ungültige Arbeitszeit...", MessageBoxButton.OK, MessageBoxImage.Information)
                SetZeitenZuordnung()
                Me.radmskBeginn.Focus()
                Exit Sub
            End If

            ' Only begin and end are set here; the hours fields of the panel are not written to
            ' the records by this method.
            For Each mitarbeiterEintrag As MitarbeiterAuswahlViewModel In pMitarbeiterList
                Dim zeitwertZuordnung As ZeitwertViewModel = CType(CType(mitarbeiterEintrag, MitarbeiterAuswahlViewModel).Tag, ZeitwertViewModel)
                ZeitwertAktualisieren(zeitwertZuordnung, Sub(z)
                                                             z.Beginn = _Beginn
                                                             z.Ende = _Ende
                                                         End Sub
                                              )
            Next


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "AKTIONEN"

    ''' <summary>
    ''' Prints a list of records by writing it to an XML file in WinReportHelper.TempPath and
    ''' starting the external WinReport program on that file. A missing program ends the method with
    ''' a message naming its expected folder. A missing temp folder is created.
    ''' </summary>
    Private Sub ZeitlisteDrucken(pImportZeitwerte As List(Of ZeitwertViewModel))
        Try
            ' Plausibilitäts-Checks:
            If Not System.IO.File.Exists(WinReportHelper.WinReportFilePath) Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbNewLine _
                                & Path.GetDirectoryName(WinReportHelper.WinReportFilePath) & " vor.",
                                 "",
                                 MessageBoxButton.OK,
                                 MessageBoxImage.Asterisk
                              )
                Exit Sub
            End If

            Dim strTempPath As String = WinReportHelper.TempPath
            If Not IO.Directory.Exists(strTempPath) Then
                IO.Directory.CreateDirectory(strTempPath)
            End If
            ' The file name is the current time down to the second, so prints made in different
            ' seconds get separate files.
            Dim strDateiName As String = strTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
            XML.WriteXMLFile_Zeitliste(strDateiName, pImportZeitwerte)
            ' WinReport starts only if the XML writer actually created the file; otherwise the
            ' method ends without a message. The parameters quote module, mode and file path, and
            ' pass the company number unquoted.
            If System.IO.File.Exists(strDateiName) Then
                Dim strParameter As String = "Modul=""5002"" FirmenNr=" & AppSettings.DataAccess.FirmenNr.ToString() _
                                                              & " Modus=""P"" XML=""" & strDateiName & """"
                WinReportHelper.StartWinReport(strParameter, False)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Applies one change to a record and revalidates every record the change touches. Overlaps are
    ''' found both before and after the change, so records it stops overlapping are rechecked along
    ''' with those it starts overlapping. For example, if A overlapped B and its new times overlap C
    ''' instead, A, B and C are all validated. The change runs between EditItem and CommitEdit so
    ''' the grid treats it as an edit of that row. Errors are not caught here and reach the caller's
    ''' catch.
    ''' </summary>
    Private Sub ZeitwertAktualisieren(pZeitwert As ZeitwertViewModel, psubZeitwertÄnderung As Action(Of ZeitwertViewModel))

        Dim allZeitwerte As List(Of Zeitwert) = VM.Zeitwerte.Select(Function(zw) zw.Zeitwert).ToList
        Dim overlappingZeitwerte As List(Of Zeitwert) = ZeitwertValidierung.ZeitüberschneidungenErkennen(pZeitwert.Zeitwert, allZeitwerte)

        Me.radgrdZeitwerte.Items.EditItem(pZeitwert)
        psubZeitwertÄnderung(pZeitwert)
        Me.radgrdZeitwerte.Items.CommitEdit()

        'neue zeitüberschneidungen erkennen
        allZeitwerte = VM.Zeitwerte.Select(Function(zw) zw.Zeitwert).ToList
        ' The list is rebuilt after the change because the action may have added a record to
        ' VM.Zeitwerte, as UpdateMitarbeiterZuordnung does.
        Dim newOverlappingZeitwerte As List(Of Zeitwert) = ZeitwertValidierung.ZeitüberschneidungenErkennen(pZeitwert.Zeitwert, allZeitwerte)

        '### Konsolidieren
        Dim recordsToValidate As New List(Of Zeitwert)
        recordsToValidate.Add(pZeitwert.Zeitwert)
        recordsToValidate.AddRange(overlappingZeitwerte)
        ' Except leaves out records already in the pre-change overlap list, so the same record is
        ' not taken twice from the two lists.
        recordsToValidate.AddRange(newOverlappingZeitwerte.Except(overlappingZeitwerte))

        'validierung Stammdaten checken
        For Each validierungsZeitwert In recordsToValidate
            ' Each record is validated against the post-change list and against the project, wage
            ' type and employee master data in AppSettings.
            ZeitwertValidierung.ZeitwertValidieren(validierungsZeitwert, allZeitwerte, AppSettings.ProjekteStamm, AppSettings.LohnartenStamm, AppSettings.MitarbeiterStamm)
        Next

    End Sub
    ''' <summary>
    ''' Saves all records to the import table in one call and returns whether it worked. Deleted
    ''' records with a RecordNr other than 0 are sent with Import cleared and the import time and
    ''' user filled in. Each of them adds a line to the ByRef protocol text. Deleted records with
    ''' RecordNr 0 are not sent at all.
    ''' </summary>
    Private Function ZeitwerteSpeichern(ByRef pstrProtokollEintrag As String) As Boolean
        Dim blnSpeichern As Boolean

        '### Zeitwerte speichern
        Dim strError As String = ""
        ' A single timestamp is taken so every deleted record gets the same ImportiertAm.
        Dim dtImport As Date = Date.Now

        '### Konsolidieren

        'nur die zum Löschen markieten
        Dim markItemsToDelete As List(Of ZeitwertViewModel) = VM.GelöschteZeitwerte.Where(Function(zw) zw.RecordNr <> 0).ToList
        For Each zeitwertEintrag In markItemsToDelete
            zeitwertEintrag.Import = False
            zeitwertEintrag.ImportiertAm = dtImport
            zeitwertEintrag.ImportiertVon = AppSettings.Benutzer.Name
            ' Each line reads like "Aktion: Importdatensatz gelöscht => <name> am: <dd.MM.yy>,
            ' Arbeitszeit: 07:00-15:30 Uhr".
            pstrProtokollEintrag &= vbNewLine & "Aktion: Importdatensatz gelöscht => " & zeitwertEintrag.MitarbeiterName & " am: " & zeitwertEintrag.Datum.ToString("dd.MM.yy") _
                                         & ", Arbeitszeit: " & zeitwertEintrag.Beginn.ToString("HH:mm") & "-" & zeitwertEintrag.Ende.ToString("HH:mm") & " Uhr"

        Next

        ' Current and deleted records go into one list, so the single SetDataZeitwerte call stores
        ' both.
        Dim allZeitwerte As List(Of Zeitwert) = VM.Zeitwerte.Select(Function(zw) zw.Zeitwert).ToList
        allZeitwerte.AddRange(markItemsToDelete.Select(Function(zw) zw.Zeitwert))
        'Änderungen speichern

        SynchroData.SetDataZeitwerte(EnumZeitwertTabelle.Import, allZeitwerte, strError)

        ' Success is judged only by strError staying empty. On an error the dialog shows the text
        ' returned by SetDataZeitwerte in its details section, and False is returned.
        If Not String.IsNullOrEmpty(strError) Then
            ''Dialogbox für Fehlermeldung
            Dim strAnzeige As String = "Fehler beim Speichern der Zeitwerte in der Datenbank"
            Dim strProtokoll = strAnzeige & vbNewLine & vbNewLine & strError
            CdMsgBox.ShowMsg(strAnzeige, "Fehlermeldung", strProtokoll, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
            blnSpeichern = False
        Else
            blnSpeichern = True
        End If
        Return blnSpeichern
    End Function


#End Region

End Class
