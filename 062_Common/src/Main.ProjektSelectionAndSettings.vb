' Handles the project-selection and settings parts of the main window: deleting or deactivating a
' project, importing a project or repair from VelveLor, refreshing all data, and saving company
' settings. Project actions work on the shared AppSettings.ProjektAuswahl list. After any change
' they reload it with GetProjektAuswahl and then rebuild the overview with
' SetDataProjektÜbersicht, always in that order. The settings handlers copy control values into
' AppSettings.EinstellungenFirma and pass UpdateXBZPEinstellungen a list of field names, so each
' button writes only its own group of fields.
Imports AutoCompleteTextBox.Editors
Imports BaseControlLibrary
Imports BaseControlLibrary.Primitives
Imports Common.OPCOM_API_Com
Imports Common.VB.Access
Imports Common.VB.Converter
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Enumerations
Imports Common.VB.Extensions
Imports Common.VB.Text
Imports Common.VB.UserControls
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Enumerations
Imports DataObjects
Imports Dialogs
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ChartView
Imports Telerik.Windows.Controls.DataVisualization.Charting
Imports Telerik.Windows.Controls.Input
Imports Telerik.Windows.Controls.Legend
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.ToolBar
Imports Telerik.Windows.Data
Imports Telerik.Windows.Documents.Fixed.FormatProviders.Pdf
Imports Telerik.Windows.Controls.Docking

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Controls read by the Einstellungen handlers at the end of this class. Declaring them
    ''' WithEvents allows Handles clauses to bind to them.
    ''' </summary>
    Friend WithEvents radnumMitarbeiterAnzahl As Telerik.Windows.Controls.RadNumericUpDown
    Friend WithEvents radAnsichtStandard As System.Windows.Controls.RadioButton
    Friend WithEvents chkAnsichtStandardMitKolonne As System.Windows.Controls.CheckBox
    Friend WithEvents chkAnsichtStandardMitRechnung As System.Windows.Controls.CheckBox
    Friend WithEvents radAnsichtKolonne As System.Windows.Controls.RadioButton
    Friend WithEvents chkAnsichtKolonneMitSuchbegriff As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Both values are converted with CInt when saved by Event_radbtnGerüstPlanungÜbernehmen_Click.
    ''' </summary>
    Friend WithEvents radnumGerüstStichtag As Telerik.Windows.Controls.RadNumericUpDown
    Friend WithEvents radnumGerüstVerlängern As Telerik.Windows.Controls.RadNumericUpDown

#Region "Projektauswahl"

    ''' <summary>
    ''' Deletes the project only if no wage values (Lohnwerte) have been booked on it; otherwise it
    ''' offers to deactivate it. The project number and repair flag come from the caller. An empty
    ''' number only shows a hint. For a repair, the literal number "Reparatur" is treated as no
    ''' concrete repair selected.
    ''' </summary>
    Private Sub DeleteOrDeactivateProjekt(pstrPrjNr As String, pbolReparatur As Boolean)
        If String.IsNullOrEmpty(pstrPrjNr) Then
            MessageBox.Show(Me, "Bitte wählen Sie das Projekt aus, das gelöscht werden soll." & vbCrLf &
                            "Klicken Sie hierzu innerhalb der Projektübersicht auf die Zeile mit dem Projekt (beliebiger Tag) und wiederholen Sie anschließend den Vorgang.", "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        ElseIf pbolReparatur And String.Equals(pstrPrjNr, "Reparatur") Then
            MessageBox.Show(Me, "Wählen Sie bitte das Reparatur-Projekt aus, das gelöscht werden soll. " & vbCrLf &
                            "Klicken Sie hierzu auf eine beliebige Bauphase (Zeitbalken) des Reparatur-Projekts und wiederholen Sie den Vorgang.", "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        Dim strMessage As String = ""
        Dim strError As String = ""

        ' The wage-value query is limited to this project and repair flag. Any error text stops
        ' the method before anything is deleted or changed.
        Dim ds As DataSet = CommonPlanBZP.Classes.PlanBZPData.GetDataLohnwerteZeitraum(Nothing, Nothing, strError, pstrPrjNr, pbolReparatur, Nothing)
        If Not String.IsNullOrEmpty(strError) Then
            strMessage = "Fehler beim Einlesen der Lohnwerte."
            CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", (strMessage & vbCrLf & vbCrLf & strError),
                             "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        End If

        ' Any row in the first table counts as booked: one row is enough to block deletion and
        ' lead to the deactivation path.
        Dim bolVerbucht As Boolean = (ds.Tables(0).Rows.Count > 0)

        If Not bolVerbucht Then
            If MessageBox.Show(Me, $"{If(pbolReparatur, "Reparatur-", "")}Projekt: {pstrPrjNr} löschen?", "Projekt löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then
                ' Deletion happens only on Yes. On No nothing is changed, but the lists are still
                ' reloaded below.
                BZPData.ProjektData.DeleteProjekt(pstrPrjNr, pbolReparatur, True, True, True)
            End If
        Else
            ' Only booked projects are loaded here, because the Aktiviert flag decides between an
            ' information message and the deactivation offer.
            Dim tmpProjektAuswahl As DataObjects.ProjektAuswahl = BZPData.ProjektData.GetDataProjektAuswahlByPrjNr(strError, pstrPrjNr, pbolReparatur)

            If Not String.IsNullOrEmpty(strError) Then
                strMessage = $"Fehler beim Einlesen des BZP-{If(pbolReparatur, "Reparatur-", "")}Projekts {pstrPrjNr}"
                CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", (strMessage & vbCrLf & vbCrLf & strError),
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Exit Sub
            ElseIf IsNothing(tmpProjektAuswahl) Then
                MessageBox.Show(Me, $"Das BZP-{If(pbolReparatur, "Reparatur-", "")}Projekt {pstrPrjNr} wurde nicht in der Datenbank gefunden.",
                                "WinBZP - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            strMessage = $"Das {If(pbolReparatur, "Reparatur-", "")}Projekt: {pstrPrjNr} kann nicht gelöscht werden, weil bereits Lohnwerte in der Nachkalkulation auf dieses Projekt verbucht wurden.{Constants.vbCrLf}{Constants.vbCrLf}"
            ' An already deactivated project gets only an explanation, and the method exits
            ' without reloading the lists.
            If tmpProjektAuswahl.Aktiviert = False Then
                strMessage = strMessage & "Dieses Projekt wurde bereits deaktiviert." & vbCrLf
                strMessage = strMessage & "Mit Hilfe des ""alle Projekte""-Hakens können Sie deaktivierte Projekte ein-/ausblenden."
                MessageBox.Show(Me, strMessage, "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            Else
                strMessage = strMessage & "Möchten Sie das Projekt nun stattdessen deaktivieren?"
                If MessageBox.Show(Me, strMessage, "Projekt löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then
                    ' Deactivation clears the Aktiviert flag and records today as the
                    ' inactive-from date. Both calls use the number and repair flag of the loaded
                    ' record.
                    CommonPlanBZP.Classes.PlanBZPData.UpdateProjektAktiviert(tmpProjektAuswahl.PrjNr, tmpProjektAuswahl.Reparatur, False)
                    CommonPlanBZP.Classes.PlanBZPData.UpdateProjektInAktivGültigAb(tmpProjektAuswahl.PrjNr, tmpProjektAuswahl.Reparatur, DateTime.Today)
                End If
            End If
        End If

        ' Reached after a deletion, a declined question or a deactivation; the early Exit Sub
        ' paths skip it. The selection list is reloaded before the overview, and the application
        ' settings are initialised last.
        GetProjektAuswahl()
        SetDataProjektÜbersicht("", False, DateTime.MinValue, False)
        InitAppSettings()
    End Sub

    ''' <summary>
    ''' The Boolean is passed to GetProjektNrFromScheduleView before it is read as the second
    ''' argument. Because arguments are evaluated left to right, any value that call writes back is
    ''' what DeleteOrDeactivateProjekt receives.
    ''' </summary>
    Private Sub Event_btnProjektLöschen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektLöschen.Click
        Try
            Dim blnReparatur As Boolean = False
            DeleteOrDeactivateProjekt(GetProjektNrFromScheduleView(blnReparatur), blnReparatur)
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnProjektLöschen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both import buttons. The sender decides whether repairs or projects are
    ''' listed, and the choice is carried into the list, the column header and the prompt.
    ''' </summary>
    Private Sub Event_radbtnProjektImport_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektImport.Click, radbtnReparaturImport.Click
        Try
            Dim strError As String = ""
            ' IIf returns Object, so the result is converted to Boolean on assignment. Any sender
            ' other than radbtnProjektImport counts as the repair import.
            Dim blnReparatur As Boolean = IIf(sender Is radbtnProjektImport, False, True)

            Dim list As List(Of DataObjectProjektAuswahlVelveLor) = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektAuswahlVelveLor(blnReparatur, strError, "", False)

            ' Any error text is reported as a failed connection to the VelveLor database, and
            ' nothing is shown for selection.
            If Not String.IsNullOrEmpty(strError) Then
                MessageBox.Show("Es konnte keine Verbindung zur Velvelor-Datenbank hergestellt werden." & vbCrLf &
                                "Details: " & strError, "Lese Projektdaten aus Velvelor...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim list_ColInfo As New List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            Dim list_Return As List(Of Object)

            ' Column definitions for the selection dialog, each naming a field of the listed
            ' items. Only the PrjNr header changes between projects and repairs, and
            ' Sachbearbeiter is the only visible column that cannot be sorted.
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "PrjNr", .Header = IIf(blnReparatur, "Reparatur-Nr.", "Projekt-Nr."), .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "PrjSuchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HAnrede", .Header = "Anrede", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HName1", .Header = "Kundenname-1", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HName2", .Header = "Kundenname-2", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HTelefon", .Header = "Telefon", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HStraße", .Header = "Straße", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HPLZ", .Header = "PLZ", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "HOrt", .Header = "Ort", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "Sachbearbeiter", .Header = "Sachbearbeiter", .IsReadOnly = True, .IsSortable = False, .IsFilterable = False, .IsVisible = True})
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            ' SelectAll is defined as a column but kept invisible.
            list_ColInfo.Add(New FindListUserControl.FieldInfo() With {.FieldName = "SelectAll", .Header = "", .IsReadOnly = True, .IsSortable = False, .IsFilterable = False, .IsVisible = False})
            Dim strPrompt As String = If(blnReparatur, "Auswahl VelveLor-Reparaturen...", "Auswahl VelveLor-Projekte...")
            ' The dialog allows single selection, so at most one item is expected. An empty result
            ' means nothing was chosen.
            list_Return = Common.VB.Dialogs.FindList.ShowFindList(list.OfType(Of Object).ToList(), list_ColInfo, strPrompt, System.Windows.Controls.SelectionMode.Single, True, "", "", 0, 0, False, False, "", Nothing, False)

            If list_Return.Count > 0 Then
                ' The result comes back as Object. The assignment works because every item in the
                ' list was built from DataObjectProjektAuswahlVelveLor.
                Dim objProjekt As DataObjectProjektAuswahlVelveLor = list_Return(0)

                ' Only the first returned item is imported; the list holds no others under single
                ' selection.
                StartImportVelveLor(objProjekt, 0, False)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuitmRefreshAll_Click(sender As Object, e As RoutedEventArgs) Handles radmnuitmRefreshAll.Click
        Try
            Refresh()
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmRefreshAll_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads everything for the current selection. It zeroes the hour totals, re-imports the XML
    ''' data for every selected project, reloads the selection and overview, and finally rebinds the
    ''' column-planning project grid so it shows the new data.
    ''' </summary>
    Private Sub Refresh()
        Try
            ' The work-order caches are cleared only when WinGALLENEX is licensed. Without a licence
            ' they are left as they are.
            If AppSettings.WinGALLENEXLizenziert = True Then
                AppSettings.Arbeitsauftraege = Nothing
                AppSettings.ArbeitsauftraegeTermine = Nothing
            End If

            ResetSollIstStunden()

            ' Each key is a type prefix plus the number, e.g. repair 1234 becomes "R1234" and
            ' project 1234 becomes "P1234", so a project and a repair with the same number stay
            ' distinct.
            Dim list As List(Of String) = (From p In AppSettings.ProjektAuswahl
                                           Select If(p.Reparatur, "R", "P") & p.PrjNr).ToList
            CommonPlanBZP.Classes.ImportXML.StartImportXML(list)

            GetProjektAuswahl()
            SetDataProjektÜbersicht("", False, DateTime.MinValue, True)

            ' Rebinding is done last so the grid reads the list produced by the reload above.
            Me.Kolonnenplanung.radgrdProjekte.Rebind()
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Refresh()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets SollStunden and IstStunden to 0 on every project in the shared selection. Refresh calls
    ''' it before the XML import.
    ''' </summary>
    Private Sub ResetSollIstStunden()
        Try
            For Each tmpProjekt As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                tmpProjekt.SollStunden = 0
                tmpProjekt.IstStunden = 0
            Next
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.ResetSollIstStunden()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checking and unchecking trigger the same reload, so the list and overview are rebuilt with
    ''' the new state of the checkbox.
    ''' </summary>
    Private Sub Event_chkAktiviert_Checked(sender As Object, e As RoutedEventArgs) Handles chkAktiviert.Checked, chkAktiviert.Unchecked
        Try
            GetProjektAuswahl()
            SetDataProjektÜbersicht("", False, DateTime.MinValue, False)
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_chkAktiviert_Checked()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radbtnProjektÖffnen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektÖffnen.Click
        Try
            ' Text made only of spaces passes this check and reaches OpenProjekt as an empty
            ' string after Trim.
            If Not String.IsNullOrEmpty(actbProjektNr.Text) Then
                OpenProjekt(actbProjektNr.Text.Trim, False)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnProjektÖffnen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region 'Projektauswahl

#Region "Einstellungen"

    ''' <summary>
    ''' Saves the default employee count and rebuilds the site-manager colour map from every
    ''' employee's Nummer and Farbe. A missing value is replaced by the control's Minimum before
    ''' conversion.
    ''' </summary>
    Private Sub Event_radbtnMitarbeiterAnzahlÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnMitarbeiterAnzahlÜbernehmen.Click
        Try
            If IsNothing(radnumMitarbeiterAnzahl.Value) Then
                radnumMitarbeiterAnzahl.Value = radnumMitarbeiterAnzahl.Minimum
            End If
            AppSettings.EinstellungenFirma.MitarbeiterAnzahlDefault = CType(radnumMitarbeiterAnzahl.Value, Integer)
            ' Clearing first drops colours of employees no longer listed. Because the loop assigns
            ' through the indexer, a duplicate Nummer keeps the last employee's colour instead of
            ' failing.
            AppSettings.EinstellungenFirma.BauleiterFarben.Clear()
            For Each mitarb As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                AppSettings.EinstellungenFirma.BauleiterFarben(mitarb.Nummer) = mitarb.Farbe
            Next
            ' The projects tab is selected before saving, so the switch happens even if saving
            ' then reports an error.
            radobiProjekte.IsSelected = True

            Dim strError As String = ""
            ' Only the two named fields are written; other members of EinstellungenFirma are not
            ' saved by this call.
            BZPData.ProjektData.UpdateXBZPEinstellungen(AppSettings.EinstellungenFirma, strError, New List(Of String) From {NameOf(XBZPEinstellungen.MitarbeiterAnzahlDefault), NameOf(XBZPEinstellungen.BauleiterFarben)})

            If Not String.IsNullOrEmpty(strError) Then
                Dim strMessage As String = "Fehler beim Speichern der Mitarbeiter-Einstellungen."
                CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", (strMessage & vbCrLf & vbCrLf & strError),
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnMitarbeiterAnzahlÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radbtnAnsichtStandardKolonneÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAnsichtStandardKolonneÜbernehmen.Click
        Try
            ' If neither radio button is checked, AnsichtDefaultEnum keeps its previous value.
            If radAnsichtStandard.IsChecked Then
                AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard
            ElseIf radAnsichtKolonne.IsChecked Then
                AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung
            End If
            ' IsChecked is a nullable Boolean. Comparing it with True maps both Nothing and False
            ' to False.
            AppSettings.EinstellungenFirma.AnsichtKolonnenplanungSuchbegriff = chkAnsichtKolonneMitSuchbegriff.IsChecked = True
            AppSettings.EinstellungenFirma.AnsichtStandardKolonne = chkAnsichtStandardMitKolonne.IsChecked = True
            AppSettings.EinstellungenFirma.AnsichtStandardRechnung = chkAnsichtStandardMitRechnung.IsChecked = True

            Dim strError As String = ""
            ' The four names restrict the save to the view settings set above.
            BZPData.ProjektData.UpdateXBZPEinstellungen(AppSettings.EinstellungenFirma, strError, New List(Of String) From {NameOf(XBZPEinstellungen.AnsichtDefault),
                                                                                                                            NameOf(XBZPEinstellungen.AnsichtKolonnenplanungSuchbegriff),
                                                                                                                            NameOf(XBZPEinstellungen.AnsichtStandardKolonne),
                                                                                                                            NameOf(XBZPEinstellungen.AnsichtStandardRechnung)
                                                                                                                            })

            If Not String.IsNullOrEmpty(strError) Then
                Dim strMessage As String = "Fehler beim Speichern der Ansicht."
                CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", (strMessage & vbCrLf & vbCrLf & strError),
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnAnsichtStandardKolonneÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radbtnGerüstPlanungÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnGerüstPlanungÜbernehmen.Click
        Try
            ' CInt rounds half to even, so a spinner value of 2.5 is stored as 2 and 3.5 as 4.
            AppSettings.EinstellungenFirma.GerüstStichtagPrüfung = CInt(radnumGerüstStichtag.Value)
            AppSettings.EinstellungenFirma.GerüstVerlängern = CInt(radnumGerüstVerlängern.Value)

            Dim strError As String = ""
            ' Only the two scaffold fields (GerüstStichtagPrüfung and GerüstVerlängern) are
            ' written. The error text names them as Bauphasen settings.
            BZPData.ProjektData.UpdateXBZPEinstellungen(AppSettings.EinstellungenFirma, strError, New List(Of String) From {NameOf(XBZPEinstellungen.GerüstStichtagPrüfung), NameOf(XBZPEinstellungen.GerüstVerlängern)})

            If Not String.IsNullOrEmpty(strError) Then
                Dim strMessage As String = "Fehler beim Speichern der Bauphasen-Einstellungen."
                CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", (strMessage & vbCrLf & vbCrLf & strError),
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnGerüstPlanungÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region 'Einstellungen

End Class
