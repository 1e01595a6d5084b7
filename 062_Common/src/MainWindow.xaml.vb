' Deletes and edits Bauphase entries and their devices in the main window's schedule, switches
' between the Standard and Kolonnenplanung views, and filters a phase's MitarbeiterNachkalk list
' against recorded absences. An appointment URL identifies a Bauphase, and a "[G]" suffix followed
' by a number marks one device inside it. Delete and edit both look the phase up in
' AppSettings.ProjektÜbersichtBauphasen, write the change through BZPData.ProjektData, reload the
' project with SetDataProjekt, and redraw whichever view AnsichtDefaultEnum names.
' AppSettings.PrjChanged is set True while the change is applied and reset to False after the
' redraw. Edit calls delete to discard a newly inserted phase whose dialog closed without changes.
Imports System.Data.Odbc
Imports System.Data.Sql
Imports System.Transactions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Telerik.Windows.Automation.Peers
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Docking
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Imports BZPData
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.FuncRoutines
Imports Common.VB.SQLDB
Imports CommonPlanBZP
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Common
Imports System.Web
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Documents.Fixed.FormatProviders.Docx
Imports Telerik.Windows.Drawing
Imports Telerik.Windows.Persistence.Services
Imports Telerik.Windows.Persistence.Storage
Imports System.Windows.Media.Effects
Imports Telerik.Windows.Controls.Navigation

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' With a URL of the form "&lt;phase&gt;[G]&lt;n&gt;", only device n is removed; otherwise the
    ''' whole phase is removed and the remaining phases of the same project and kind are renumbered.
    ''' pbolCancel comes back True when the delete is blocked or declined. pbolDialog only skips the
    ''' confirmation for a whole phase; device deletion always asks.
    ''' </summary>
    Private Sub BauphaseGerätDelete(pstrURL As String, Optional pbolDialog As Boolean = True, Optional ByRef pbolCancel As Boolean = False)
        Try
            If String.IsNullOrEmpty(pstrURL) Then Exit Sub
            Dim bolGerät As Boolean = False
            Dim lngGeräteIndex As Long = 0
            If pstrURL.Contains("[G]") Then
                ' Splits the device index off the URL. For "abc[G]3" the tail "[G]3" becomes "3",
                ' so the index is 3 and the URL becomes "abc". If the tail is not numeric,
                ' TryParse leaves the index at 0.
                Dim strGeräteIndex As String = pstrURL.Substring(pstrURL.IndexOf("[G]"))
                strGeräteIndex = strGeräteIndex.Replace("[G]", "")
                Long.TryParse(strGeräteIndex, lngGeräteIndex)
                pstrURL = pstrURL.Substring(0, pstrURL.IndexOf("[G]"))
                bolGerät = True
            End If
            ' Project number and Reparatur flag are read from the URL after the device suffix has
            ' been cut off.
            Dim strPrjNr As String = GetPrjNrFromAppointmentURL(pstrURL, False)
            Dim bolReparatur As Boolean = GetReparaturFromAppointmentURL(pstrURL)
            Dim intBauphase As Integer = 0

            ' The key is the phase's URL (its BZPGUID); Find returns the first hit while RemoveAll drops every hit.
            Dim BauphaseCopy As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(x) x.URL = pstrURL)
            If Not IsNothing(BauphaseCopy) Then
                If Not bolGerät Then
                    ' A result above 0 blocks the delete, shows the notice and reports the cancel
                    ' to the caller.
                    Dim intDialog As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(BauphaseCopy.PrjNr, BauphaseCopy.Reparatur, BauphaseCopy.Beginn, BauphaseCopy.Ende, Date.Today, 0)
                    If intDialog > 0 Then
                        MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & BauphaseCopy.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbCrLf & "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                        pbolCancel = True
                        Exit Sub
                    Else
                        If pbolDialog Then
                            If MessageBox.Show(Me, "Bauphase: " & BauphaseCopy.Bezeichnung & " aus Projekt: " & strPrjNr & " löschen?", "Bauphase löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) <> MessageBoxResult.Yes Then
                                pbolCancel = True
                                Exit Sub
                            End If
                        End If
                        intBauphase = BauphaseCopy.Bauphase
                        ' The phase is removed before the loops below, so it is not renumbered
                        ' along with the others.
                        AppSettings.ProjektÜbersichtBauphasen.RemoveAll(Function(x) x.URL = pstrURL)
                        BZPData.ProjektData.DeleteResources(BauphaseCopy.URL, True, True, "", 0)
                        For Each processingBauphase In AppSettings.ProjektÜbersichtBauphasen
                            ' VB's And binds tighter than Or, so the bracket is true exactly when
                            ' both phases have the same Reparatur flag. Because of Exit For, only
                            ' the first matching phase in list order has its predecessor link
                            ' cleared to 0.
                            If processingBauphase.VorgängerBauphase = intBauphase AndAlso processingBauphase.PrjNr = strPrjNr AndAlso (bolReparatur And processingBauphase.Reparatur Or Not bolReparatur And Not processingBauphase.Reparatur) Then
                                processingBauphase.VorgängerBauphase = 0
                                Exit For
                            End If
                        Next
                        ' Closes the gap in the numbering. Example: deleting phase 2 from phases 1
                        ' to 4 turns 3 into 2 and 4 into 3, and a predecessor of 3 becomes 2. The
                        ' predecessor shift matches on project number alone.
                        For Each processingBauphase In AppSettings.ProjektÜbersichtBauphasen
                            If processingBauphase.Bauphase > intBauphase AndAlso processingBauphase.PrjNr = strPrjNr AndAlso (bolReparatur And processingBauphase.Reparatur Or Not bolReparatur And Not processingBauphase.Reparatur) Then
                                processingBauphase.Bauphase -= 1
                            End If
                            If processingBauphase.VorgängerBauphase > intBauphase AndAlso processingBauphase.PrjNr = strPrjNr Then
                                processingBauphase.VorgängerBauphase -= 1
                            End If
                        Next
                    End If
                Else
                    If MessageBox.Show(Me, "Gerät: " & GetMaschineFromIndex(lngGeräteIndex) & " aus Bauphase: " & BauphaseCopy.Bezeichnung & " löschen?", "Gerät löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) <> MessageBoxResult.Yes Then
                        pbolCancel = True
                        Exit Sub
                    End If
                    ' Removes only the device with this index from the phase. The phase list
                    ' itself is not changed.
                    BZPData.ProjektData.DeleteResources(BauphaseCopy.URL, False, False, "", CInt(lngGeräteIndex))
                End If

                AppSettings.PrjChanged = True
            End If

            ' The reload and redraw also run when no phase matched the URL.
            Me.Cursor = Cursors.Wait
            BZPData.ProjektData.SetDataProjekt(strPrjNr, bolReparatur, True)
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                SetDataProjektÜbersicht(strPrjNr, True, radSchedProjektÜbersicht.CurrentDate, False)
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                SetDataKolonnenÜbersicht(strPrjNr, True, radSchedProjektÜbersicht.CurrentDate)
            End If
            AppSettings.PrjChanged = False
            Me.Cursor = AppSettings.curDefault
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseDelete()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current date and the visible days from the view being left to the view being
    ''' shown, so the timeline stays at the same place. It then toggles the panels and stores the
    ''' choice in AnsichtDefaultEnum, which delete and edit read to pick their redraw. A value that
    ''' matches neither case only updates the stored setting.
    ''' </summary>
    Private Sub SwitchView(Optional penuAnsichtDefault As XBZPEinstellungen.EnumPlanungsAnsicht = XBZPEinstellungen.EnumPlanungsAnsicht.Standard)
        Try
            Select Case True
                Case penuAnsichtDefault = XBZPEinstellungen.EnumPlanungsAnsicht.Standard
                    radpanFunktionsleiste.IsPinned = True
                    radSchedProjektÜbersicht.CurrentDate = Kolonnenplanung.radschedKolonnenÜbersicht.CurrentDate
                    radschedViewTimeLineProjektÜbersicht.VisibleDays = Kolonnenplanung.radschedViewTimeLineKolonnenÜbersicht.VisibleDays
                    grdStandardplanung.Visibility = Visibility.Visible
                    stpAnsicht.Visibility = Visibility.Visible
                    stpBauleiter.Visibility = Visibility.Visible
                    grdKolonnenplanung.Visibility = Visibility.Collapsed
                    borRepOrArbAuf.Visibility = Visibility.Visible
                Case penuAnsichtDefault = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung
                    radpanFunktionsleiste.IsPinned = False
                    Kolonnenplanung.radschedKolonnenÜbersicht.CurrentDate = radSchedProjektÜbersicht.CurrentDate
                    Kolonnenplanung.radschedViewTimeLineKolonnenÜbersicht.VisibleDays = radschedViewTimeLineProjektÜbersicht.VisibleDays
                    grdStandardplanung.Visibility = Visibility.Collapsed
                    stpAnsicht.Visibility = Visibility.Collapsed
                    stpBauleiter.Visibility = Visibility.Collapsed
                    grdKolonnenplanung.Visibility = Visibility.Visible
                    borRepOrArbAuf.Visibility = Visibility.Collapsed
            End Select

            AppSettings.EinstellungenFirma.AnsichtDefaultEnum = penuAnsichtDefault
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SwitchView()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens BauphaseDetail modally. If the dialog reports changes, the project is recalculated,
    ''' the staff assignment is handled for the current view, and the project is reloaded and
    ''' redrawn at the phase's start date. If there are no changes and the phase was just inserted,
    ''' it is deleted again without a prompt.
    ''' </summary>
    Public Sub BauphaseEdit(pstrURL As String, Optional pbolInsertNew As Boolean = False)

        Dim strURL As String = pstrURL
        Try
            If String.IsNullOrEmpty(strURL) Then Exit Sub
            ' While WinGALLENEX is licensed, a phase that has work-order dates cannot be edited.
            If AppSettings.WinGALLENEXLizenziert Then
                If Not IsNothing(AppSettings.ArbeitsauftraegeTermine.Find(Function(y) y.ArbAufTerminGUID = strURL)) Then
                    MessageBox.Show("die Korrektur von Arbeitsaufträgen ist nicht zulässig", "Prüfe Arbeitsaufträge...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If


            'alte Bauphase sichern, um Änderungen der Mitarbeiteranzahl detektieren zu können
            Dim AlteBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(z) z.URL = strURL)
            Dim AlteBauphaseMitarbeiterAnzahl As Integer = AlteBauphase.Dauer


            ' The device suffix is removed so that the dialog, the lookups and the reload all work
            ' on the phase URL.
            If strURL.Contains("[G]") Then strURL = strURL.Substring(0, strURL.IndexOf("[G]"))
            Dim strPrjNr As String = GetPrjNrFromAppointmentURL(strURL, False)
            Dim bolReparatur As Boolean = GetReparaturFromAppointmentURL(strURL)

            Me.Cursor = Cursors.Wait
            Dim BauphaseDetail As New BauphaseDetail
            With BauphaseDetail
                ' In Kolonnenplanung the staff count cannot be edited in the dialog, and an info
                ' text is shown instead.
                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                    .radnumMitarbeiterAnzahl.IsEnabled = True
                    .txbInfoMitarbeiterKolonne.Visibility = Visibility.Collapsed
                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    .radnumMitarbeiterAnzahl.IsEnabled = False
                    .txbInfoMitarbeiterKolonne.Visibility = Visibility.Visible
                End If
                .URL = strURL
                .CalcStart = True
                .InsertNew = pbolInsertNew
            End With
            Me.Cursor = AppSettings.curDefault
            BauphaseDetail.ShowDialog()
            If BauphaseDetail.HasChanges Then
                Dim RegisterFehlzeitenMitarbeiterList As New List(Of MitarbeiterZuordnung.RegisterFehlzeitenMitarbeiter)

                ' The phase is looked up again after the dialog closes. If it is not found,
                ' dtAnchor stays Date.MinValue and the event handlers stay attached.
                Dim changedBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(z) z.URL = strURL)

                ReCalc(strPrjNr, bolReparatur)
                AppSettings.PrjChanged = True

                Dim dtAnchor As Date = Date.MinValue
                If Not IsNothing(changedBauphase) Then
                    dtAnchor = changedBauphase.Beginn
                    ' The handlers are detached before the reload and redraw below. This method
                    ' does not reattach them.
                    DisableEventHandler()
                    RemoveHandler Kolonnenplanung.radschedKolonnenÜbersicht.AppointmentEdited, AddressOf Kolonnenplanung.Event_radschedKolonnenÜbersicht_AppointmentEdited
                End If


                ' Only in the Standard view, when the dialog flags a new staff assignment, is the
                ' assignment dialog opened. Employees it registers in the shared
                ' _RegisterFehlzeitenMitarbeiterList are copied here and passed to
                ' ConvertMitarbeiterToVorplanung after the redraw.
                If BauphaseDetail.MitarbeiterZuordnungNeu AndAlso AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                    Dim MitarbeiterzuordnungDialog As New MitarbeiterZuordnung(strURL, New List(Of DataObjects.Mitarbeiter))
                    MitarbeiterzuordnungDialog.ShowDialog()
                    If MitarbeiterZuordnung._RegisterFehlzeitenMitarbeiterList.Count > 0 Then
                        RegisterFehlzeitenMitarbeiterList = MitarbeiterZuordnung._RegisterFehlzeitenMitarbeiterList
                    End If

                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    Dim bolBereinigt As Boolean = False
                    ' In Kolonnenplanung, employees with absences in the phase period are removed
                    ' from MitarbeiterNachkalk. The field is only overwritten when at least one
                    ' entry was actually removed.
                    Dim strMitarbeiterNachkalkBereinigt As String = MitarbeiterNachKalkBereinigen(changedBauphase, bolBereinigt)
                    If bolBereinigt Then
                        changedBauphase.MitarbeiterNachkalk = strMitarbeiterNachkalkBereinigt
                    End If

                End If

                Me.Cursor = Cursors.Wait
                BZPData.ProjektData.SetDataProjekt(strPrjNr, bolReparatur, False)
                If changedBauphase.Dauer > AlteBauphaseMitarbeiterAnzahl Then BZPData.ProjektData.RestoreKolonneMitarbeiterAfterChanged(changedBauphase)
                ' Reparatur phases are redrawn with an empty project number, other phases with
                ' their own number. Both are anchored at the phase's start date.
                If bolReparatur Then
                    SetDataProjektÜbersicht(String.Empty, True, dtAnchor, False)
                Else
                    SetDataProjektÜbersicht(strPrjNr, True, dtAnchor, False)
                End If
                If RegisterFehlzeitenMitarbeiterList.Count > 0 Then
                    ConvertMitarbeiterToVorplanung(RegisterFehlzeitenMitarbeiterList)
                End If
                AppSettings.PrjChanged = False
                Me.Cursor = AppSettings.curDefault
            Else
                If pbolInsertNew Then
                    ' The literal False given for the ByRef cancel flag means any cancel result is
                    ' discarded here.
                    BauphaseGerätDelete(strURL, False, False)
                End If
            End If
            BauphaseDetail = Nothing
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseEdit()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the semicolon list, drops every "9999" entry and every number that appears in the
    ''' absence table for the phase's Beginn to Ende period, and joins the rest. Example:
    ''' "12;9999;34" with 34 absent returns "12" and sets pbolBereinigt True. Dropping "9999" alone
    ''' does not set the flag.
    ''' </summary>
    Public Function MitarbeiterNachKalkBereinigen(pBauphaseCheck As Bauphase, ByRef pbolBereinigt As Boolean) As String
        Dim strMitarbeiter As String = String.Empty
        Try
            Dim dsFehlzeiten As DataSet = BZPData.ProjektData.GetDataProjektdatenZeitraumFehlzeiten(pBauphaseCheck.Beginn, pBauphaseCheck.Ende)
            ' If no absences exist in the period, the result is an empty string and pbolBereinigt
            ' is left as passed in. The edit caller ignores the result in that case.
            If dsFehlzeiten.Tables(0).Rows.Count > 0 Then
                Dim nkMinusMaList As String() = pBauphaseCheck.MitarbeiterNachkalk.Split(";"c)

                For i As Integer = 0 To nkMinusMaList.Length - 1
                    If nkMinusMaList(i) <> "9999" Then
                        ' Single quotes are doubled so that a number containing an apostrophe
                        ' still forms a valid filter expression.
                        Dim drFE() As DataRow = dsFehlzeiten.Tables(0).Select("Nummer LIKE '" & nkMinusMaList(i).Replace("'", "''") & "'")
                        If drFE.Length = 0 Then strMitarbeiter &= nkMinusMaList(i) & ";" Else pbolBereinigt = True
                    End If
                Next
            End If
            ' Removes the trailing separator, so "12;56;" becomes "12;56".
            If strMitarbeiter.EndsWith(";") Then strMitarbeiter = strMitarbeiter.Substring(0, strMitarbeiter.Length - 1)
            Return strMitarbeiter
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.MitarbeiterNachKalkBereinigen()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            pbolBereinigt = False
        End Try
        ' Reached only after an exception. The caller receives Nothing, with pbolBereinigt already
        ' set to False.
        Return Nothing
    End Function


#Region "Initialize Component"

#End Region

End Class
