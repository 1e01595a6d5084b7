' Handles the user's actions on the project overview schedule: resetting construction phases,
' editing a project, starting the external planner at a chosen date, the countdown that
' periodically rebuilds the overview, jumping to a project's first or last phase, and the settings
' combos and colour pickers. Most actions first locate their targets in
' AppSettings.ProjektÜbersichtBauphasen, either by a phase URL or by the first resource of
' radSchedProjektÜbersicht.SelectedSlot. After data changes they call SetDataProjektÜbersicht to
' rebuild the schedule, which is the shared refresh path. Every handler catches its own exceptions
' and shows them in a message box, so a failure does not escape the event.
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls
Imports System.Windows.Markup

Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports Common.VB.RegularExpression
Imports Common.VB.Threading

Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.DataObjects.Planzahlen
Imports CommonPlanBZP.Views

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Data

Imports System.Windows
Imports System.Windows.Threading

Imports BZPData
Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Receives the countdown text that Event_dispTimer_Tick rewrites on every tick.
    ''' </summary>
    Friend WithEvents txbRefreshTimer As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Its SelectedValue is converted to an Integer state code and compared with
    ''' AppSettings.FirmenAdresse.Bundesland before anything is saved.
    ''' </summary>
    Friend WithEvents radcboBundesland As Telerik.Windows.Controls.RadComboBox


#Region "declarations_Projektübersicht"
    ''' <summary>
    ''' Prefix of the countdown text; the tick handler appends either the singular minute wording or
    ''' the remaining count with the plural wording.
    ''' </summary>
    Private Const _DefTextAktualisierung As String = "nächste Aktualisierung erfolgt in "


#End Region 'declarations_Projektübersicht

#Region "Bauphasen_behandeln"

    ''' <summary>
    ''' Builds the list of phases to reset, sets PA_Index to 0 on each one, then reloads the project
    ''' and rebuilds the overview. With a URL, the phases are those sharing that URL. Without one,
    ''' they are the non-repair phases of the project whose number is the selected slot's first
    ''' resource name. An empty list ends in the hint message.
    ''' </summary>
    Private Sub ProjektArtReset(ByVal pstrURL As String)

        Dim lstProjektArten As List(Of CommonPlanBZP.DataObjects.Bauphase)
        Dim bolReparatur As Boolean

        Try

            lstProjektArten = New List(Of CommonPlanBZP.DataObjects.Bauphase)

            ' Only the URL branch can set this flag, so a reset started from an empty slot always
            ' reloads with Reparatur False.
            bolReparatur = False


            ' Only Nothing counts as "no URL"; an empty string takes this branch and is matched
            ' against the phases' URLs.
            If Not IsNothing(pstrURL) Then

                Dim dtoBauphaseUrl As CommonPlanBZP.DataObjects.Bauphase

                ' Find is used only to read the Reparatur flag of the first match; the list itself
                ' is filled by FindAll below.
                dtoBauphaseUrl = AppSettings.ProjektÜbersichtBauphasen.Find(
                        Function(m As CommonPlanBZP.DataObjects.Bauphase)
                            Return m.URL = pstrURL
                        End Function)

                ' If no phase carries this URL, the list stays empty and the closing hint message
                ' is shown instead of a reset.
                If Not IsNothing(dtoBauphaseUrl) Then
                    bolReparatur = dtoBauphaseUrl.Reparatur
                    ' With a URL, the list holds only the clicked phase.
                    lstProjektArten = AppSettings.ProjektÜbersichtBauphasen.FindAll(
                            Function(m As CommonPlanBZP.DataObjects.Bauphase)
                                Return m.URL = pstrURL
                            End Function)
                End If

            Else

                ' es wurde keine URL übergeben, beim angeklickten Slot muss es sich um Reparatur oder eine Bauphase handeln
                If IsNothing(radSchedProjektÜbersicht.SelectedSlot) Then Exit Sub
                Dim ptrSlot As Slot = radSchedProjektÜbersicht.SelectedSlot

                ' A slot without resources leaves the list empty, which leads to the hint message.
                If ptrSlot.Resources.Count > 0 Then

                    Dim strProjektArt As String

                    ' A first resource of any other type makes CType throw, and the Catch below
                    ' reports it.
                    Dim ptrResource As ProjektÜbersichtResource = CType(ptrSlot.Resources(0), ProjektÜbersichtResource)

                    ' Repair orders from WinGALLENEX cannot be reset. Only the licence flag and the
                    ' resource name decide this.
                    If AppSettings.WinGALLENEXLizenziert AndAlso ptrResource.ResourceName = "Reparatur" Then
                        MessageBox.Show(Me, "diese Funktion ist bei Arbeitsaufträgen aus WinGALLENEX nicht gültig.", "Zuordnung Bauphase...", MessageBoxButton.OK,
                                        MessageBoxImage.Information)
                        Exit Sub
                    End If


                    ' The resource name of the row doubles as the project number that phases are
                    ' matched on.
                    strProjektArt = ptrResource.ResourceName

                    ' For the "Reparatur" row nothing is collected, so repair phases can only be
                    ' reset by clicking the phase itself (the URL path).
                    If strProjektArt <> "Reparatur" Then
                        lstProjektArten = AppSettings.ProjektÜbersichtBauphasen.FindAll(
                                Function(m As CommonPlanBZP.DataObjects.Bauphase)
                                    Return m.PrjNr = strProjektArt AndAlso Not m.Reparatur
                                End Function)
                    End If

                End If

            End If

            If lstProjektArten.Count > 0 Then

                ' die Bauarten zurücksetzen, d.h. Bauphase löschen...
                For Each element As CommonPlanBZP.DataObjects.Bauphase In lstProjektArten

                    Dim dtoBauphase As CommonPlanBZP.DataObjects.Bauphase

                    ' The lambda compares by reference, so it returns the very element from the
                    ' same list and the change lands on the shared object. For example, three
                    ' phases of one project all end with PA_Index 0.
                    dtoBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(
                            Function(m As CommonPlanBZP.DataObjects.Bauphase)
                                Return m Is element
                            End Function)
                    ' PA_Index 0 marks a phase as unassigned; ProjektEdit counts only PA_Index
                    ' values above 0, so reset phases drop out there.
                    dtoBauphase.PA_Index = 0

                Next

                ' Projekt einlesen, PlanZahlen gehen hierbei nicht verloren, da diese bereits gespeichert worden sind...
                ProjektData.SetDataProjekt(lstProjektArten(0).PrjNr, bolReparatur, True)
                ' Datagrid Projekt neu aufbauen
                SetDataProjektÜbersicht(lstProjektArten(0).PrjNr, True, Me.radSchedProjektÜbersicht.CurrentDate, False)

            Else

                MessageBox.Show(Me, "Klicken Sie entweder auf eine Bauphase des Projektes (zum Zurücksetzen der Bauphase), oder auf eine leere Zelle innerhalb der Projekt-Zeile (zum Zurücksetzen aller Bauphasen des Projektes).",
                                    "ungültige Funktion...", MessageBoxButton.OK, MessageBoxImage.Information)

            End If


        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.ProjektArtReset()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try

    End Sub

#End Region 'Bauphasen_behandeln


#Region "Projekte_bearbeiten"

    ''' <summary>
    ''' Rejects the generic repair row and an empty number, maps the selected project into an edit
    ''' DTO, and prepares the dialog's inputs: active employees, project types, distinct assigned
    ''' type indexes and a weeks setting. It then shows the edit window and, if anything changed,
    ''' reloads the selection list, rebuilds the overview and updates the header.
    ''' </summary>
    Private Sub ProjektEdit(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean)

        Dim dtoProjekt As DataObjects.ProjektAuswahl
        Dim dtoPrj As CommonPlanBZP.DataObjects.DataObjectProjektPlanBZP

        Dim enuMitarbeiter As IEnumerable(Of KeyValuePair(Of String, String))
        Dim lstMitarbeiter As List(Of KeyValuePair(Of String, String))
        Dim dicMitarbeiter As Dictionary(Of String, String)

        Dim enuProjektArten As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim lstProjektArten As List(Of KeyValuePair(Of Integer, String))
        Dim dicProjektArten As Dictionary(Of Integer, String)

        Dim lstPhasenProjekt As List(Of CommonPlanBZP.DataObjects.Bauphase)

        Dim ilstVorhaltungen As List(Of Integer)
        Dim strIntervallTermination As String

        Dim frmResult As ProjektBearbeitenWnd

        Dim intRefreshIntervall As Integer
        Dim datProjektEnde As Date?

        Try
            ' "Reparatur" is the row name rather than a real repair project, so the user must pick
            ' a specific phase bar first.
            If pstrPrjNr = "Reparatur" Then
                MessageBox.Show(Me, "Wählen Sie bitte das Reparaturprojekt aus. Klicken Sie hierzu auf eine beliebige Bauphase (Zeitbalken) des Projektes und wiederholen Sie den Vorgang.",
                                "Reparaturprojekt bearbeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            If String.IsNullOrEmpty(pstrPrjNr) Then
                MessageBox.Show(Me, "Bitte wählen Sie das Projekt aus das bearbeitet werden soll." & vbNewLine _
                                & "Klicken Sie hierzu innerhalb der Projektübersicht auf die Zeile mit dem Projekt (beliebiger Tag) und wiederholen Sie anschließend den Vorgang.",
                                "Projekt bearbeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            dtoProjekt = AppSettings.ProjektAuswahl.Find(
                    Function(m As DataObjects.ProjektAuswahl)
                        Return m.PrjNr = pstrPrjNr
                    End Function)
            ' An unknown project number yields an empty ProjektAuswahl, so MapFrom always gets an
            ' object and the dialog opens blank.
            dtoProjekt = If(dtoProjekt, New DataObjects.ProjektAuswahl)

            dtoPrj = New DataObjectProjektPlanBZP
            ' The flags name public instance members declared on the type itself, which excludes
            ' inherited ones.
            dtoPrj.MapFrom(dtoProjekt, System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)


            ' DropDown für Mitarbeiter befüllen
            enuMitarbeiter = From m As DataObjects.Mitarbeiter
                             In AppSettings.Mitarbeiter
                             Where m.Status = 2
                             Select New KeyValuePair(Of String, String)(m.Nummer, m.Name1)

            lstMitarbeiter = enuMitarbeiter.ToList
            dicMitarbeiter = New Dictionary(Of String, String)
            dicMitarbeiter.AddRange(lstMitarbeiter)

            ' DropDown für Projektarten befüllen
            enuProjektArten = From m As DataObjects.ProjektArt
                              In AppSettings.ProjektArten
                              Where m.PA_Index > 0
                              Select New KeyValuePair(Of Integer, String)(m.PA_Index, m.Bezeichnung)

            lstProjektArten = enuProjektArten.ToList
            dicProjektArten = New Dictionary(Of Integer, String)
            dicProjektArten.AddRange(lstProjektArten)

            lstPhasenProjekt = AppSettings.ProjektÜbersichtBauphasen.FindAll(
                    Function(m As CommonPlanBZP.DataObjects.Bauphase)
                        Return m.PrjNr = pstrPrjNr
                    End Function)

            ilstVorhaltungen = New List(Of Integer)

            ' Collects each positive PA_Index once. For example, phases with indexes 3, 3, 5 and 0
            ' give the list 3, 5.
            If lstPhasenProjekt.Count > 0 Then
                ' die Anzahl Vorhaltungen bestimmen
                For Each ptrBauphase As CommonPlanBZP.DataObjects.Bauphase In lstPhasenProjekt
                    If Not IsNothing(ptrBauphase.PA_Index) Then
                        If ptrBauphase.PA_Index > 0 Then
                            If ilstVorhaltungen.IndexOf(ptrBauphase.PA_Index) < 0 Then ilstVorhaltungen.Add(ptrBauphase.PA_Index)
                        End If
                    End If
                Next
            End If
            ' das Refresh-Intervall bestimmen
            strIntervallTermination = ProjektData.GetDataWinPlanerEinstellungFirma("InAktivWochen", String.Empty)
            intRefreshIntervall = 0
            Integer.TryParse(strIntervallTermination, intRefreshIntervall)

            ' Nullable, so the dialog can receive no end date.
            datProjektEnde = ProjektData.GetProjektEnde(pstrPrjNr, pbolReparatur)

            frmResult = CommonPlanBZP.Views.ProjektBearbeitenWnd.ShowDlg(dtoPrj, dicMitarbeiter, intRefreshIntervall, True, datProjektEnde, dicProjektArten, ilstVorhaltungen)


            ' The overview is rebuilt with an empty project number and Date.MinValue, then the
            ' header is set to the number and repair flag returned by the dialog, which may differ
            ' from the ones passed in.
            If frmResult.HasChanges Then
                GetProjektAuswahl()
                SetDataProjektÜbersicht("", False, Date.MinValue, False)
                SetHeaderData(frmResult.PrjNrNew, frmResult.ReparaturNew)
            End If

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler: " & (ex.Message & " in Modul:Main.Event_btnProjektEdit_Click()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' DialogResult is a nullable Boolean, so Value is read only after confirming it has one.
    ''' </summary>
    Private Sub OnClosed(sender As Object, e As WindowClosedEventArgs)
        ' this method will be called AFTER the window has closed
        If Not IsNothing(e.DialogResult) AndAlso e.DialogResult.Value Then
        End If

    End Sub

    ''' <summary>
    ''' Works out a start date: the clicked slot's start when there is no URL, otherwise the Beginn
    ''' of the phase with that URL, falling back to today. It then stops the process named WINPLANER
    ''' and starts AppSettings.WinPlanerFilePath with that date as its argument.
    ''' </summary>
    Private Sub StartWinPlaner(ByVal pstrURL As String)

        Dim datStart As Date = Date.Today
        Dim strURL As String

        Try

            strURL = pstrURL
            ' Cuts the URL at the "[G]" marker so it matches the stored phase URL; for example
            ' "abc[G]12" becomes "abc".
            If Not String.IsNullOrEmpty(strURL) AndAlso strURL.Contains("[G]") Then
                strURL = strURL.Substring(0, strURL.IndexOf("[G]"))
            End If


            ' Only Nothing counts as a click outside a phase; an empty string goes to the phase
            ' lookup and normally keeps today's date.
            If IsNothing(strURL) Then
                ' der Klick war ausserhalb einer Bauphase
                If IsNothing(radSchedProjektÜbersicht.SelectedSlot) Then Exit Sub
                Dim ptrSlot As Slot = radSchedProjektÜbersicht.SelectedSlot

                ' die Startzeit anhand des angeklickten datums ermitteln
                datStart = ptrSlot.Start
            Else
                ' Die startzeit ist das Startdatum der Bauphase
                Dim ptrBauphase As CommonPlanBZP.DataObjects.Bauphase

                ' die Bauphase anhand der bauphasen-url suchen, um die startzeit für den Winplaner festzulegen

                ptrBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(
                    Function(m As CommonPlanBZP.DataObjects.Bauphase)
                        Return m.URL = strURL
                    End Function)
                ' If no phase has this URL, datStart stays at Date.Today.
                If Not IsNothing(ptrBauphase) Then
                    datStart = ptrBauphase.Beginn
                End If
            End If


            Me.Cursor = System.Windows.Input.Cursors.Wait
            ProcessHelper.KillProcess("WINPLANER", False)

            Dim strGALLENEXPath As String
            Dim strCallArgs As String
            Dim bolCreateNoWindow As Boolean
            Dim intExitCode As Integer

            strGALLENEXPath = AppSettings.WinPlanerFilePath

            ' The custom format gives a two-digit day, two-digit month and four-digit year
            ' separated by literal dots.
            strCallArgs = "DateStart=" & datStart.ToString("dd.MM.yyyy")
            bolCreateNoWindow = False
            intExitCode = 0

            ProcessHelper.StartProcess(strGALLENEXPath, strCallArgs, bolCreateNoWindow, intExitCode, "")


            Me.Cursor = Nothing

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.StartWinPlaner()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)

        End Try

    End Sub


#End Region 'Projekte_bearbeiten

#Region "Projektübersicht_behandeln"

    ''' <summary>
    ''' Counts down with a Static counter that keeps its value between ticks and starts at -1. With
    ''' an interval of 5, the first tick gives 4, then 3, 2, 1 and 0. At 0 the overview is rebuilt
    ''' and the counter is set back to 5, so a rebuild happens every fifth tick. With an interval of
    ''' 0, the counter stays at -1 and no rebuild happens.
    ''' </summary>
    Private Sub Event_dispTimer_Tick(sender As Object, e As EventArgs)

        Static intCounter As Integer = -1
        Try
            If intCounter < 0 Then

                intCounter = _intRefreshIntervall - 1
            Else

                intCounter = intCounter - 1
            End If

            If intCounter = 0 Then
                ' den Timer Stoppen und die Übersicht aktualisieren
                SetDataProjektÜbersicht("", False, Date.MinValue, False)

                ' Timer wieder aktivieren
                intCounter = _intRefreshIntervall

            End If

            ' A count of 1 gets the singular wording; every other value, including the value just
            ' reset after a refresh, is shown as a number of minutes.
            If intCounter = 1 Then
                txbRefreshTimer.Text = _DefTextAktualisierung & " einer Minute."
            Else
                txbRefreshTimer.Text = _DefTextAktualisierung & intCounter.ToString & " Minuten."

            End If

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_dispTimer_Tick()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)

        End Try
    End Sub

    ''' <summary>
    ''' The button's Tag holds the project number. The generic "Reparatur" row has to be resolved to
    ''' a concrete repair project from the schedule view before DeleteOrDeactivateProjekt is called.
    ''' </summary>
    Private Sub Event_radbtnPrjLöschen_Click(sender As Object, e As RoutedEventArgs)

        Dim ptrButton As Telerik.Windows.Controls.RadButton
        Dim strProjektNr As String
        Dim bolReparatur As Boolean

        Try

            ' Assigned without a cast, which relies on late binding; any sender other than a
            ' RadButton throws, and the Catch reports it.
            ptrButton = sender
            strProjektNr = ptrButton.Tag
            bolReparatur = String.Equals(strProjektNr, "Reparatur")
            If bolReparatur Then
                ' Reparatur wird anhand der Koordinate (Projekt und leeres Start-Datum) angeklickt. In diesem Fall das aktuelle Reparaturprojekt suchen
                bolReparatur = False
                strProjektNr = GetProjektNrFromScheduleView(bolReparatur)
                If Not bolReparatur Then
                    MessageBox.Show(Me, "Wählen Sie bitte das Reparatur-Projekt aus, das gelöscht werden soll. Klicken Sie hierzu auf eine beliebige Bauphase (Zeitbalken) des Reparatur-Projekts und wiederholen Sie den Vorgang.",
                                    "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If

            DeleteOrDeactivateProjekt(strProjektNr, bolReparatur)

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radbtnPrjLöschen_Click()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radbtnWarningProjektDeadline_Click(sender As Object, e As RoutedEventArgs)
        Try

            ' Shows only a fixed information message.
            MessageBox.Show(Me, "Detailierte Infos...", "ToDo...", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radbtnWarningProjektDeadline_Click()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Moves the schedule's CurrentDate to the earliest or latest phase Beginn of the project,
    ''' depending on whether the button's Name is "radbtnPrjBeginn". If no phase is found for a
    ''' normal project, it offers to deactivate the project.
    ''' </summary>
    Private Sub Event_radbtnPrjBeginnEnde_Click(sender As Object, e As RoutedEventArgs)

        Dim ptrButton As Telerik.Windows.Controls.RadButton = sender
        Dim bolData As Boolean
        Dim datBeginn As Date
        Dim datEnde As Date

        Dim bolReparatur As Boolean
        Dim strPrjNr As String
        Dim bolIsBeginn As Boolean

        Try

            bolData = False
            ' The start values lie far in the future and far in the past, so the first matching
            ' phase always replaces the one that is compared.
            datBeginn = New Date(2099, 12, 31)
            datEnde = New Date(2000, 1, 1)
            strPrjNr = ptrButton.Tag

            bolReparatur = False
            bolIsBeginn = ptrButton.Name = "radbtnPrjBeginn"


            ' For the repair row, all repair phases of every project are scanned. The end date is
            ' also taken from Beginn, the latest start among them.
            If strPrjNr = "Reparatur" Then
                bolReparatur = True

                For Each ptrBauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                    If ptrBauphase.Reparatur Then
                        If bolIsBeginn Then
                            ' Beginn des Reparaturprojekts
                            If ptrBauphase.Beginn < datBeginn Then datBeginn = ptrBauphase.Beginn
                        Else
                            ' ende des reparaturprojekts
                            If ptrBauphase.Beginn > datEnde Then datEnde = ptrBauphase.Beginn
                        End If
                        bolData = True
                    End If
                Next

            Else
                ' In this branch bolReparatur is False, so both conditions reduce to the
                ' non-repair phases of this project number.
                For Each ptrBauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                    If ptrBauphase.PrjNr = strPrjNr Then
                        If bolIsBeginn Then

                            If (bolReparatur And ptrBauphase.Reparatur) Or (Not bolReparatur And Not ptrBauphase.Reparatur) Then
                                If ptrBauphase.Beginn < datBeginn And Not ptrBauphase.Reparatur Then datBeginn = ptrBauphase.Beginn
                                bolData = True
                            End If
                        Else
                            If (bolReparatur And ptrBauphase.Reparatur) Or (Not bolReparatur And Not ptrBauphase.Reparatur) Then
                                If ptrBauphase.Beginn > datEnde And Not ptrBauphase.Reparatur Then datEnde = ptrBauphase.Beginn
                                bolData = True
                            End If
                        End If
                    End If
                Next
            End If

            If bolData Then
                ' wenn bolData=true, dann ist datBeginn gesetzt worden.
                radSchedProjektÜbersicht.CurrentDate = If(bolIsBeginn, datBeginn, datEnde)
            Else
                ' Without phases, a normal project may be deactivated; choosing No, or closing the
                ' box, changes nothing.
                If Not bolReparatur Then
                    Select Case MessageBox.Show(Me, "Für dieses Projekt wurden keine Bauphasen hinterlegt." & vbNewLine _
                                                & "Soll das Projekt jetzt deaktiviert werden?", "Projektstatus...", MessageBoxButton.YesNo, MessageBoxImage.Question)
                        Case MessageBoxResult.Yes
                            ' projekt aus Winplaner deaktivieren
                            CommonPlanBZP.Classes.PlanBZPData.UpdateProjektAktiviert(strPrjNr, bolReparatur, False)
                            CommonPlanBZP.Classes.PlanBZPData.UpdateProjektInAktivGültigAb(strPrjNr, bolReparatur, Date.Today)
                            MessageBox.Show(Me, "Das Projekt wurde erfolgreich deaktiviert. Die Änderungen werden beim nächsten Programmstart wirksam.",
                                            "Projekt deaktiviert...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End Select

                Else
                    MessageBox.Show(Me, "Für Reparaturprojekte wurden keine Bauphasen hinterlegt.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            End If

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radbtnPrjBeginnEnde_Click()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Ignored until _bolMainLoaded is True. The Tag of the first added item becomes the site
    ''' manager number. Both overview filters are then reapplied, even when nothing was added and
    ''' the previous number remains.
    ''' </summary>
    Private Sub Event_radcboBauleiter_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboBauleiter.SelectionChanged
        Try
            If _bolMainLoaded = True Then

                If e.AddedItems.Count > 0 Then
                    AppSettings.BauleiterPersNr = CType(e.AddedItems(0), RadComboBoxItem).Tag
                End If

                SetFilterBeobachtungszeitraumPrjÜbersicht()
                SetFilterBeobachtungszeitraumÜbersichtBauleiter()
            End If

        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radcboBauleiter_SelectionChanged()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the holiday list on every selection, but saves only when the state code differs
    ''' from the stored one. The in-memory address is changed before saving, so a save error leaves
    ''' it changed while the error dialog with details is shown and the handler exits.
    ''' </summary>
    Private Sub Event_radcboBundesland_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Dim intBundesland As Integer
        Dim strError As String

        Try

            ListFeiertageBundeslandJahr()


            If Not IsNothing(radcboBundesland.SelectedValue) Then
                intBundesland = CType(radcboBundesland.SelectedValue, Integer)
                If intBundesland <> AppSettings.FirmenAdresse.Bundesland Then
                    AppSettings.FirmenAdresse.Bundesland = intBundesland

                    strError = String.Empty
                    ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        Dim strMessage As String = "Fehler beim Speichern des Bundeslandes."
                        CdMsgBox.ShowMsg(strMessage,
                            "Fehlermeldung", strMessage & vbNewLine & vbNewLine _
                            & strError,
                            "Details", MessageBoxButton.OK, MessageBoxImage.Error,
                            MessageBoxResult.None)

                        Exit Sub
                    End If


                    MessageBox.Show(Me, "Die bundeslandspezifischen Feiertage werden erst bei der nächsten Arbeitssitzung aktiviert." _
                                    & vbNewLine & "Bitte starten Sie daher jetzt den Bauzeitenplaner neu.",
                                    "Umstellung Bundesland...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If
            ' Reached only when no save error occurred; marks the routed SelectionChanged event as
            ' handled so it does not bubble further.
            e.Handled = True

        Catch ex As System.Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)


        End Try
    End Sub

    Private Sub Event_radcboFeiertageJahr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Try
            ' A year change only rebuilds the holiday list; nothing is saved.
            ListFeiertageBundeslandJahr()


        Catch ex As System.Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)


        End Try

    End Sub

    ''' <summary>
    ''' The picker's Tag holds the employee number, and the colour is stored on the employee as its
    ''' string form. An unmatched number leaves dtoMa Nothing, the assignment then throws, and the
    ''' Catch shows the message.
    ''' </summary>
    Private Sub Event_radcpiFarbeMitarbeiter_SelectedColorChanged(sender As Object, e As EventArgs)

        Dim strPersNr As String

        Try
            If IsNothing(CType(sender, RadColorPicker).Tag) Then Exit Sub

            strPersNr = CType(sender, RadColorPicker).Tag

            Dim dtoMa As DataObjects.Mitarbeiter

            dtoMa = AppSettings.Mitarbeiter.Find(
                    Function(m As DataObjects.Mitarbeiter)
                        Return m.Nummer = strPersNr
                    End Function)
            If Not IsNothing(CType(sender, RadColorPicker).SelectedColor) Then
                dtoMa.Farbe = CType(sender, RadColorPicker).SelectedColor.ToString()
            End If


        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radcpiFarbeMitarbeiter_SelectedColorChanged()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radcpiFarbe_SelectedColorChanged(sender As Object, e As EventArgs)

        Dim strKey As String
        Dim lstFarben As List(Of DataObjects.Farbe)
        Dim dtoFarbe As DataObjects.Farbe

        Try

            ' Colour changes are applied only while _ColorChanged is True.
            If _ColorChanged Then

                strKey = CType(sender, RadColorPicker).Tag

                If IsNothing(strKey) Then Exit Sub
                ' The grid's ItemsSource must be a List(Of Farbe). The picker edits that list's
                ' entry with the matching SaveConfig directly, so the grid and the list stay the same
                ' objects.
                lstFarben = CType(radgrdFarben.ItemsSource, List(Of DataObjects.Farbe))
                dtoFarbe = lstFarben.Find(
                        Function(m As DataObjects.Farbe)
                            Return m.SaveConfig = strKey
                        End Function)

                ' Here the Color value itself is stored, unlike the employee picker, which stores
                ' a string.
                If Not IsNothing(CType(sender, RadColorPicker).SelectedColor) Then dtoFarbe.Farbe = CType(sender, RadColorPicker).SelectedColor

            End If


        Catch ex As System.Exception
            MessageBox.Show(Me, "Fehler " & (ex.Message & " in Modul:Main.Event_radcpiFarbe_SelectedColorChanged()"), "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
        End Try
    End Sub
#End Region 'Projektübersicht_behandeln


End Class
