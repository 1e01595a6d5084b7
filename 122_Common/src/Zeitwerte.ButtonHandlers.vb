' Handles the buttons, the grouping combo box and the time fields of the Zeitwerte window, whose
' booking rows come from VM.Zeitwerte. On import, the marked rows are filtered and the import is
' blocked if any of them is faulty. Otherwise the user confirms, with an extra warning for
' unchecked rows that have warnings or overlaps. The underlying entities then go to SynchroData,
' the rows are stamped and saved through ZeitwerteSpeichern, and the window closes. Each OK/Cancel
' pair either applies the grid's selection through an Update… method or restores that grid through
' the matching Set… method, while Save, the report and the project picker share VM,
' _ProtokollEintrag and _ProjektSelected with the rest of the class.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Calvario.Configuration
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Partial Public Class Zeitwerte
    Inherits Window
    Implements IViewStateManagerClient

#Region "Properties / Konstruktor / Init / Fields"

#End Region

#Region "Eventhandler"
    ''' <summary>
    ''' Runs the import as a chain of early exits: faulty rows stop it, a declined question stops
    ''' it, a failed import stops it, and only a full success reaches the closing steps at the end
    ''' of the method.
    ''' </summary>
    Private Sub Evt_radbtnImport_Click(sender As Object, e As RoutedEventArgs) Handles radbtnImport.Click
        Try
            ' prüfen ob noch Buchung zum Import vorhanden (markiert)
            Dim listWerte As List(Of ViewModels.ZeitwertViewModel) = (From zw As ViewModels.ZeitwertViewModel In VM.Zeitwerte Where zw.Import = True).ToList
            ' The unmarked rows are collected here but are not read again in this method.
            Dim listNichtImportieren As List(Of ViewModels.ZeitwertViewModel) = (From zw In VM.Zeitwerte Where zw.Import = False).ToList
            ' Prüfen ob fehlerhafte Daten markiert (nicht importierbar)
            If listWerte.Count > 0 Then
                ' Shared line format for the error and warning lists: ID, date as
                ' day.month.two-digit year, employee name and project number.
                Dim vorlageArbVer As String = "{0}. am: {1:dd.MM.yy} bei Mitarbeiter: {2} (Prj.: {3})"
                ' A single faulty marked row is enough to block the whole import; the user must
                ' fix or unmark it first.
                Dim listFehler As List(Of ViewModels.ZeitwertViewModel) = (From zw In listWerte Where zw.HatFehler = True).ToList
                If listFehler.Count > 0 Then
                    ' At most 20 rows are listed so the message box stays readable; for example,
                    ' 23 faulty rows give 20 lines plus the "und weitere..." line.
                    Dim strAuswahlFehler As List(Of String) = (From fc As ViewModels.ZeitwertViewModel In listFehler.Take(20)
                                                               Select String.Format(vorlageArbVer, fc.ID_Zeitwert, fc.Datum, fc.MitarbeiterName, fc.PrjNr)).ToList
                    Dim strAuswahl As String = String.Join(vbNewLine, strAuswahlFehler)
                    If listFehler.Count > 20 Then strAuswahl &= vbNewLine & "und weitere..."
                    MessageBox.Show("Fehlerhafte Buchungen können nicht importiert werden." & vbNewLine &
                                    "Folgende Buchungen sind betroffen: " & vbNewLine & strAuswahl,
                                    "prüfe Buchungen...", MessageBoxButton.OK, MessageBoxImage.Warning)
                    ' Leaves the window open so the faulty rows can be corrected.
                    Exit Sub
                End If

                Dim strMsg As String = "Wollen Sie jetzt "
                ' Builds the count and plural, for example 1 gives "1 Buchung" and 3 gives "3
                ' Buchungen".
                strMsg &= listWerte.Count.ToString & " Buchung" & If(listWerte.Count > 1, "en", "")
                strMsg &= " in die Nachkalkulation importieren?"
                Dim img As MessageBoxImage = MessageBoxImage.Question
                ' A row needs the extra warning if it has warnings or time overlaps and has not
                ' been marked as checked; checked rows pass without it.
                Dim listWarnung As List(Of ViewModels.ZeitwertViewModel) = (From zw In listWerte Where (zw.HatWarnungen Or zw.HatZeitüberschneidungen) = True And zw.Geprüft = False).ToList
                If listWarnung.Count > 0 Then
                    Dim strAuswahlWarnungen As List(Of String) = (From fc As ViewModels.ZeitwertViewModel In listWarnung.Take(20)
                                                                  Select String.Format(vorlageArbVer, fc.ID_Zeitwert, fc.Datum, fc.MitarbeiterName, fc.PrjNr)).ToList
                    Dim strAuswahl As String = String.Join(vbNewLine, strAuswahlWarnungen)
                    If listWarnung.Count > 20 Then strAuswahl &= vbNewLine & "und weitere..."
                    ' The warning and the list are put in front of the original question, so the
                    ' user is still asked the same yes/no question, now with a warning icon.
                    strMsg = "ACHTUNG:" & vbNewLine &
                             "Sie haben nicht-geprüfte Buchungen mit Warnungen zum importieren ausgewählt!" & vbNewLine &
                             "Folgende Buchungen sind betroffen: " & vbNewLine & strAuswahl &
                             vbNewLine & vbNewLine & strMsg
                    img = MessageBoxImage.Warning
                End If

                ' Daten-Import auf Bestätigung
                If MessageBox.Show(strMsg, "Daten-Synchronisierung...", MessageBoxButton.YesNo, img) = MessageBoxResult.Yes Then
                    ' The import works on the entity objects behind the view models, not on the
                    ' view models themselves.
                    Dim listModels As List(Of Common.VB.Data.Entities.Zeitwert) = (From zw As ViewModels.ZeitwertViewModel In listWerte Select zw.Zeitwert).ToList
                    ' Zeitwerte in die Nachkalkulation importieren
                    If SynchroData.ImportLohnwerte(listModels, _ProtokollEintrag) Then
                        ' One timestamp is taken before the loop so that every row of this import
                        ' gets the same ImportiertAm value.
                        Dim zeitImport As DateTime = Date.Now
                        ' Zeitwerte als importiert markieren
                        For Each drag As ViewModels.ZeitwertViewModel In listWerte
                            ' Setting these on the view models is what ZeitwerteSpeichern below
                            ' writes back, marking the rows as imported in the database.
                            drag.ImportiertAm = zeitImport
                            drag.ImportiertVon = AppSettings.Benutzer.Name
                        Next
                        ' Zeitwerte in der DB als importiert markieren...
                        ZeitwerteSpeichern(_ProtokollEintrag)
                        ' Enthält ZW-Model eine VorNotiz? => Synchronisieren
                        SynchroData.SynchroNotizenWinPlaner(listModels)
                        ' Synchronisieren aktiver Projekt mit WinPlaner übergeben (=> V-App: Urlaub und Krank)
                        If AppSettings.DataAccess.DBType = DataAccess.EnumDBType.SQL Then
                            ' Project synchronisation runs only when the configured database type
                            ' is SQL; with any other type it is skipped.
                            SynchroData.SynchroProjekteWinPlaner(listModels)
                        End If
                        ' Flag kept in the class state, set only after the import and all
                        ' follow-up synchronisation calls have returned.
                        _ImportStarted = True
                        ControlFunctions.SetInfoText("Import Lohnwerte erfolgreich abgeschlossen.")
                        ' Importiert Protokoll anzeigen
                        ImportprotokollDrucken(listWerte)
                    Else
                        ' After a failed import the window stays open with all changes kept once
                        ' this message is confirmed.
                        Dim strInfo As String = "Fehler beim Import der Lohnwerte. Bitte Protokolleintrag beachten."
                        ' The user is pointed to the protocol entry passed to ImportLohnwerte for
                        ' the details of the failure.
                        MessageBox.Show(strInfo, "Lohnwerte importieren...", MessageBoxButton.OK, MessageBoxImage.Error)
                        ControlFunctions.SetInfoText(strInfo)
                        ' Exits before IsDirty is reset and the window is closed.
                        Exit Sub
                    End If
                Else
                    ' The user answered No, so nothing is imported and the window stays open.
                    Exit Sub
                End If
            ElseIf VM.Zeitwerte.Count > 0 Then
                ' Rows exist but none is marked; the window stays open so the user can mark some.
                MessageBox.Show("Bitte markieren Sie die Datensätze die importiert werden sollen.",
                                "keine Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            ' Reached after a successful import, and when the list has no rows at all.
            VM.IsDirty = False
            ' Resetting IsDirty first lets the window close without being treated as having
            ' unsaved changes.
            Me.Close()
        Catch ex As Exception
            ' Any exception in the import path is only shown; the window stays open in whatever
            ' state the steps so far left it.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a static help text explaining how to change the start or end time of several rows at
    ''' once with Ctrl-click selection.
    ''' </summary>
    Private Sub Evt_radbtnInfoMehrfachAuswahl_Click(sender As Object, e As RoutedEventArgs)
        MessageBox.Show("Falls Sie mehrere Buchungen (Zeilen) in einem Arbeitsvorgang mit gleichen Zeiten (Beginn oder Ende) verändern möchten, gehen Sie bitte wie folgt vor:" & vbNewLine &
                        "Halten Sie die [Strg-Taste] gedrückt und markieren Sie die Buchungen (durch 'Klick' in die Zeile) die verändert werden sollen." & vbNewLine &
                        "Anschließend korrigieren Sie Zeit (z.B. Beginn). Nach dem Verlassen der Zelle (Tabulator-Taste) werden alle zuvor markierten Buchungen " &
                        "mit dem neuen Inhalt (Wert) übernommen.",
                        "Mehrfachauswahl", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub Evt_radbtnKorrekturInfo_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Opens the correction manual, a PDF addressed by a component resource path inside an
            ' assembly, in a separate viewer of fixed size.
            Dim dlg As New DokuViewer With { _
                .DocumentSource = "PhotoAppSynchro;component/Resources/Anleitung Korrekturmodul SynchroTool.pdf", _
                .Title = "Korrektur Zeitwerte", _
                .Height = 800, _
                .Width = 1000
            }
            dlg.Show()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Applies or discards the wage-type assignment; the wait cursor is always reset in Finally,
    ''' even after an error.
    ''' </summary>
    Private Sub Evt_radbtnOKCancelLohnarten_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            ' Assumes the grid is bound to a List of MitarbeiterAuswahlViewModel; any other source
            ' throws an InvalidCastException, which the Catch below shows.
            Dim list As List(Of ViewModels.MitarbeiterAuswahlViewModel) = DirectCast(radgrdLohnarten.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel))
            Dim listSelected As List(Of ViewModels.MitarbeiterAuswahlViewModel) = list.FindAll(Function(f) f.IsSelected = True)
            ' Select Case True runs only the first case whose condition holds; OK with no selected
            ' rows matches neither case, so nothing happens.
            Select Case True
                Case sender Is radbtnOKLohnarten AndAlso listSelected.Count > 0
                    UpdateLohnartZuordnung(listSelected)
                Case sender Is radbtnCancelLohnarten
                    SetLohnartenZuordnung()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other OK/Cancel handlers, this one works on rows whose selection changed, so rows
    ''' that were deselected count as well.
    ''' </summary>
    Private Sub Evt_radbtnOKCancelMitarbeiter_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            Dim list As List(Of ViewModels.MitarbeiterAuswahlViewModel) = DirectCast(radgrdMitarbeiter.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel))
            Dim listChanged As List(Of ViewModels.MitarbeiterAuswahlViewModel) = list.FindAll(Function(f) f.HasSelectionChanged = True)
            Select Case True
                Case sender Is radbtnOKMitarbeiter
                    ' OK with no changed rows does nothing, so unchanged assignments are not
                    ' rewritten.
                    If listChanged.Count > 0 Then
                        UpdateMitarbeiterZuordnung(listChanged)
                    End If
                Case sender Is radbtnCancelMitarbeiter
                    ' IsCheck muss hier explizit zurückgesetzt werden, da ansonsten beim SetMitarbeiterZuordnung die PropertyChanged-Events
                    ' mit IsChecked=False nicht reagieren (SelectionChange = True bleibt bestehen);
                    ' Die geänderten Selektionen werden beim SetZeitenZuordnung zurückgesetzt und die Änderungen angezeigt
                    If listChanged.Count > 0 Then
                        ' Takes every row of the grid, not only the changed ones, so all
                        ' HasSelectionChanged flags are cleared before the assignment is rebuilt.
                        Dim listSelected As List(Of ViewModels.MitarbeiterAuswahlViewModel) = DirectCast(radgrdMitarbeiter.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel))
                        listSelected.ForEach(Sub(f) f.HasSelectionChanged = False)
                        ' Cancel restores the grid only when something was changed; with no
                        ' changes the grid is left as it is.
                        SetMitarbeiterZuordnung()
                    End If
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the wage-type handler: OK needs at least one selected project row, and
    ''' Cancel restores the project assignment.
    ''' </summary>
    Private Sub Evt_radbtnOKCancelProjekt_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            Dim list As List(Of ViewModels.MitarbeiterAuswahlViewModel) = DirectCast(radgrdProjekt.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel))
            Dim listSelected As List(Of ViewModels.MitarbeiterAuswahlViewModel) = list.FindAll(Function(f) f.IsSelected = True)
            Select Case True
                Case sender Is radbtnOKProjekt AndAlso listSelected.Count > 0
                    UpdateProjektZuordnung(listSelected)
                Case sender Is radbtnCancelProjekt
                    SetProjektZuordnung()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Needs no grid list: OK calls UpdateTätigkeitZuordnung whatever is selected, and Cancel
    ''' restores the activity assignment.
    ''' </summary>
    Private Sub Evt_radbtnOKCancelTätigkeit_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            Select Case True
                Case sender Is radbtnOKTätigkeit
                    UpdateTätigkeitZuordnung()
                Case sender Is radbtnCancelTätigkeit
                    SetTätigkeitZuordnung()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the times grid: OK applies only if at least one row is selected, and Cancel
    ''' restores the times assignment.
    ''' </summary>
    Private Sub Evt_radbtnOKCancelZeiten_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            Dim list As List(Of ViewModels.MitarbeiterAuswahlViewModel) = DirectCast(radgrdZeiten.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel))
            Dim listSelected As List(Of ViewModels.MitarbeiterAuswahlViewModel) = list.FindAll(Function(f) f.IsSelected = True)
            Select Case True
                Case sender Is radbtnOKZeiten AndAlso listSelected.Count > 0
                    UpdateZeitenZuordnung(listSelected)
                Case sender Is radbtnCancelZeiten
                    SetZeitenZuordnung()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick one project from AppSettings.ProjekteStamm in a find list with three
    ''' read-only, sortable columns: project number, search term and repair flag.
    ''' </summary>
    Private Sub Evt_radbtnProjektAuswahl_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim flinfo As New List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            flinfo.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                .FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True, .IsSortable = True,
                .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(70)
            })
            flinfo.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                .FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True,
                .IsFilterable = False, .IsVisible = True
            })
            flinfo.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                .FieldName = "RepYesNo", .Header = " Reparatur ", .IsReadOnly = True, .IsSortable = True,
                .IsFilterable = False, .IsVisible = True
            })

            ' Single selection mode means the result holds at most one entry, so only the first
            ' item is read below.
            Dim result As List(Of Object) = FindList.ShowFindList(AppSettings.ProjekteStamm.OfType(Of Object).ToList, flinfo,
                                                                  "Auswahl VelveLor-Projekte...", System.Windows.Controls.SelectionMode.Single, True, "",
                                                                  "Info: ...", 1000, 600, False, False, "", Nothing, False)
            If result.Count > 0 Then
                ' The items of the find list are the ProjekteStamm objects, so the first result is
                ' cast back to DataObjects.Projekt.
                _ProjektSelected = DirectCast(result(0), DataObjects.Projekt)
                radbtnProjektAuswahl.Content = "Projekt: " & _ProjektSelected.PrjNr & vbNewLine & _ProjektSelected.Suchbegriff
            Else
                ' An empty result clears the chosen project; the button text is changed only when
                ' a project is chosen.
                _ProjektSelected = Nothing
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the time list for the rows marked for import only; unmarked rows are not part of the
    ''' report.
    ''' </summary>
    Private Sub Evt_radbtnReportZeitliste_Click(sender As Object, e As RoutedEventArgs) Handles radbtnReportZeitliste.Click
        Try
            Dim listZeitwerte As List(Of ViewModels.ZeitwertViewModel) = (From fc As ViewModels.ZeitwertViewModel In VM.Zeitwerte Where fc.Import = True Select fc).ToList
            If listZeitwerte.Count > 0 Then
                ' The wait cursor is set only when printing starts, but Finally resets it on every
                ' path.
                Me.Cursor = Cursors.Wait
                ZeitlisteDrucken(listZeitwerte)
            Else
                MessageBox.Show("Es liegen derzeit keine Arbeitszeiten für den Import vor.", "Zeitliste drucken...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Evt_radbtnSave_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSave.Click
        Try
            ' Closes the window only when saving reports success; on failure the window stays open
            ' and IsDirty keeps its value.
            If ZeitwerteSpeichern(_ProtokollEintrag) Then
                ControlFunctions.SetInfoText("Die aktuellen Änderungen der Arbeitszeiten wurden gespeichert.")
                VM.IsDirty = False
                Me.Close()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid grouping from the Tag of the chosen combo item, hiding the column that the
    ''' grouping already shows in its group headers.
    ''' </summary>
    Private Sub Evt_radcboGruppierung_DropDownClosed(sender As Object, e As EventArgs)
        Try
            ' Closes the drop-down explicitly before the possibly slow regrouping starts.
            radcboGruppierung.IsDropDownOpen = False
            ' Guards against the event firing before the grid exists.
            If IsNothing(radgrdZeitwerte) Then Exit Sub
            Me.Cursor = Cursors.Wait

            With radgrdZeitwerte
                ' Existing groupings are removed first so that the descriptors of different
                ' choices never pile up.
                If .GroupDescriptors.Count > 0 Then .GroupDescriptors.Clear()
            End With

            Dim groupDescriptor As GroupDescriptor
            ' Any Tag other than "1", "2" or "3" leaves the grid ungrouped, with the column
            ' visibility unchanged.
            Select Case CStr(DirectCast(radcboGruppierung.SelectedItem, RadComboBoxItem).Tag)
                Case "1"
                    radgrdcolProjekt.IsVisible = False
                    radgrdcolMitarbeiter.IsVisible = True
                    ' Tag "1": rows are grouped by the Group member, and the project column is
                    ' hidden.
                    groupDescriptor = New GroupDescriptor() With {.Member = "Group"}
                    radgrdZeitwerte.GroupDescriptors.Add(groupDescriptor)
                Case "2"
                    radgrdcolProjekt.IsVisible = True
                    radgrdcolMitarbeiter.IsVisible = False
                    ' Tag "2": rows are grouped by employee name, and the employee column is
                    ' hidden.
                    groupDescriptor = New GroupDescriptor() With {.Member = "MitarbeiterName"}
                    radgrdZeitwerte.GroupDescriptors.Add(groupDescriptor)
                Case "3"
                    radgrdcolProjekt.IsVisible = False
                    radgrdcolMitarbeiter.IsVisible = False
                    ' Tag "3": nested grouping, first by Group and then by employee name inside
                    ' each group, with both columns hidden.
                    groupDescriptor = New GroupDescriptor() With {.Member = "Group"}
                    radgrdZeitwerte.GroupDescriptors.Add(groupDescriptor)
                    groupDescriptor = New GroupDescriptor() With {.Member = "MitarbeiterName"}
                    radgrdZeitwerte.GroupDescriptors.Add(groupDescriptor)
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Selects the whole content of the start or end mask field when it gets focus, so that typed
    ''' input replaces the old time instead of being inserted into it.
    ''' </summary>
    Private Sub Evt_raddtpBeginnEndeDauer_GotFocus(sender As Object, e As RoutedEventArgs)
        Try
            Select Case True
                Case sender Is radmskBeginn
                    radmskBeginn.SelectionStart = 0
                    ' The selection length is the mask length, which covers every position of the
                    ' masked input.
                    radmskBeginn.SelectionLength = radmskBeginn.Mask.Length
                Case sender Is radmskEnde
                    radmskEnde.SelectionStart = 0
                    radmskEnde.SelectionLength = radmskEnde.Mask.Length
                Case Else
                    ' Nicht relevant, da nicht editierbar!
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
