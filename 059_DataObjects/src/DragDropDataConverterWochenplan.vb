' Drag-and-drop handling for a Telerik ScheduleView week plan, where every drop becomes a
' WoPlAction raised through the shared UpdateAfterDragDrop event. CanDrop first snaps the
' destination slot to one whole day. Drop then rejects holidays, Saturdays and Sundays according
' to the settings. It routes the drop by the AppSettings flag that marks where the drag started:
' the project grid, the employee grid, the vehicle/machine grid, or a move inside the schedule
' itself. The dragged data arrives through Main.DropProjekt, Main.DropStandardProjekt,
' Main.DropMitarbeiter and Main.DropFahrzeugMaschine, and Drop resets the source flag and clears
' these after use. Duplicate checks read the WochenplanungProjekt and WochenplanungMitarbeiter
' lists.
Imports System.Windows
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports ViewModels

''' <summary>
''' Because the event is Shared, handlers subscribe on the class, and a drop on any instance reaches
''' all of them.
''' </summary>
Public Class DragDropDataConverterWochenplan
    Inherits ScheduleViewDragDropBehavior

    Public Property PrjUpdate As DataObjectProjekt

    ''' <summary>
    ''' Zeitplanverschiebung muss an DB übermittelt werden!!!
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Event UpdateAfterDragDrop As EventHandler
    ''' <summary>
    ''' Mutates the first destination slot in place so the drop always covers exactly one calendar
    ''' day. For example, hovering at 14:30 on a day gives Start at 00:00 of that day and End at
    ''' 00:00 of the next day. It returns True even when there are no slots; only an exception leads
    ''' to the error dialog and False.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal state As DragDropState) As Boolean
        Try
            If state.DestinationSlots.Count > 0 Then
                ' Rebuilds the date from year, month and day with zero time, discarding the hour
                ' the pointer was over.
                state.DestinationSlots(0).Start = New Date(DatePart(DateInterval.Year, state.DestinationSlots(0).Start), DatePart(DateInterval.Month, state.DestinationSlots(0).Start), DatePart(DateInterval.Day, state.DestinationSlots(0).Start), 0, 0, 0)
                state.DestinationSlots(0).End = DateAdd(DateInterval.Day, 1, state.DestinationSlots(0).Start)
            End If
            Return True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Works in stages: resolve the target slot and view mode, validate the day, then take exactly
    ''' one branch by drag origin. Each branch either returns without changes, shows a message, or
    ''' raises one or more UpdateAfterDragDrop events carrying a WoPlAction. Any exception ends in
    ''' the Catch dialog.
    ''' </summary>
    Public Overrides Sub Drop(ByVal state As DragDropState)
        Try
            Dim dtmDropSlotDate As Date
            ' A slot of any other type, or no slot at all, ends the drop silently.
            Dim myDropSlotWochenplanung As DragDropSlot = TryCast(state.DestinationSlots.FirstOrDefault, DragDropSlot)
            Dim bolDropSlotIsModus1 As Boolean = False
            If IsNothing(myDropSlotWochenplanung) Then
                Return
            End If
            ' The view mode comes from the runtime type name of the first resource:
            ' ProjektResource means the project view, anything else the employee view. An empty
            ' resource list makes this indexer throw, which ends in the Catch dialog.
            Dim type As Type = myDropSlotWochenplanung.Resources(0).[GetType]()
            If type.Name = "ProjektResource" Then bolDropSlotIsModus1 = True
            ' Time is stripped again so the later comparisons with PrjStart match stored midnight
            ' dates.
            dtmDropSlotDate = New Date(DatePart(DateInterval.Year, myDropSlotWochenplanung.Start), DatePart(DateInterval.Month, myDropSlotWochenplanung.Start), DatePart(DateInterval.Day, myDropSlotWochenplanung.Start))
            Dim strFeiertag As String = String.Empty
            ' The holiday check runs first, so a holiday on a Saturday shows the holiday message.
            ' strFeiertag is filled by IsFeiertag and shown in the message.
            If (False = My.Settings.ArbeitFeiertagZulassen) AndAlso PlanBZPData.IsFeiertag(dtmDropSlotDate, strFeiertag) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg($"Bei dem ausgewählten Tag handelt es sich um einen Feiertag ({strFeiertag}).{vbNewLine}Die Bearbeitung an Feiertagen ist lt. Einstellung in der Konfiguration nicht erlaubt. Sie können dies bei Bedarf in der Konfiguration im Menüpunkt [Tagesplanung] ändern.", "prüfe Arbeiten an Feiertagen...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Return
            ElseIf (False = My.Settings.SamstagArbeitstag) AndAlso (DateAndTime.Weekday(dtmDropSlotDate, vbSunday) = FirstDayOfWeek.Saturday) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg($"Bei dem ausgewählten Tag handelt es sich um einen Samstag.{vbNewLine}Die Bearbeitung an Samstagen ist lt. Einstellung in der Konfiguration nicht erlaubt. Sie können dies bei Bedarf in der Konfiguration im Menüpunkt [Tagesplanung] ändern.", "prüfe Arbeiten am Wochenende...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Return
            ElseIf (DateAndTime.Weekday(dtmDropSlotDate, vbSunday) = FirstDayOfWeek.Sunday) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg($"Bei dem ausgewählten Tag handelt es sich um einen Sonntag.{vbNewLine}Die Bearbeitung an Sonntagen ist grundsätzlich nicht erlaubt.", "prüfe Arbeiten am Wochenende...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Return
            End If
            If AppSettings.DragEventFromDataGridProjekt Then
                ' The flag is reset before any further check or return, so a later drag inside the
                ' schedule is not routed into this branch.
                AppSettings.DragEventFromDataGridProjekt = False
                If Not IsNothing(Main.DropProjekt) Then
                    Dim strDropObjPrjNr As String = Main.DropProjekt.PrjNr
                    Dim bolDropObjRep As Boolean = Main.DropProjekt.Reparatur
                    ' Projects are identified by number plus repair flag, so the same number can
                    ' exist once as a project and once as a repair; the dropped project must exist
                    ' in AppSettings.ProjektList.
                    Dim myPrjListItem As DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc As DataObjectProjekt) fc.PrjNr = strDropObjPrjNr And fc.Reparatur = bolDropObjRep)
                    If Not IsNothing(myPrjListItem) Then
                        Dim myWoPlPrjListItem As DataObjectProjekt
                        ' In the project view, a project already planned on that exact day ends
                        ' the drop, which keeps one entry per project per day.
                        If bolDropSlotIsModus1 Then
                            myWoPlPrjListItem = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = strDropObjPrjNr And f.Reparatur = bolDropObjRep And f.PrjStart = dtmDropSlotDate)))
                            If Not IsNothing(myWoPlPrjListItem) Then
                                Return
                            End If
                        Else
                            myWoPlPrjListItem = WochenplanungMitarbeiter.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = strDropObjPrjNr And f.Reparatur = bolDropObjRep And f.PrjStart = dtmDropSlotDate)))
                        End If
                        ' The date is written onto the dragged object itself before it travels in
                        ' the event.
                        Main.DropProjekt.PrjStart = dtmDropSlotDate
                        ' In the employee view, Content2 carries the employee resource of the
                        ' target row; Source tells the handler which view the drop came from.
                        Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.InsertProjekt, .Content1 = Main.DropProjekt, .Content2 = If(bolDropSlotIsModus1, Nothing, myDropSlotWochenplanung.Resources(0)), .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                        RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)
                    End If

                    ' Cleared whether or not the project was found, so the next drop starts empty.
                    Main.DropProjekt = Nothing
                ElseIf Not IsNothing(Main.DropStandardProjekt) Then
                    Main.DropStandardProjekt.PrjStart = dtmDropSlotDate
                    If bolDropSlotIsModus1 Then
                        Dim myStandardPrjListItem As DataObjectProjekt
                        ' Project number 99999999 marks the standard project; in the project view
                        ' only one may exist per day.
                        myStandardPrjListItem = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) CBool(f.PrjNr = "99999999" And f.PrjStart = dtmDropSlotDate))
                        If Not IsNothing(myStandardPrjListItem) Then
                            Return
                        End If
                        Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.InsertStandardProjekt, .Content1 = Main.DropStandardProjekt, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                        RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)
                    Else
                        Dim myDropObjMA As MitarbeiterResource = CType(myDropSlotWochenplanung.Resources(0), MitarbeiterResource)
                        ' In the employee view, a drop is refused only when that day's standard
                        ' project already has a position for this employee. When no standard
                        ' project exists yet that day, Content1 below is Nothing.
                        Dim myWoPlMAStandardPrjListItem As DataObjectProjekt = WochenplanungMitarbeiter.WochenplanungList.Find(Function(f As DataObjectProjekt) CBool(f.PrjNr = "99999999" And f.PrjStart = dtmDropSlotDate))
                        If Not IsNothing(myWoPlMAStandardPrjListItem) Then
                            If Not IsNothing(myWoPlMAStandardPrjListItem.ItemsSource.Find(Function(f As DataObjectProjektPosition) (CBool(f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = myDropObjMA.Nummer)))) Then
                                Return
                            End If
                        End If
                        ' Content3 passes the drop day separately, since Content1 may be Nothing.
                        Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.InsertMA, .Content1 = myWoPlMAStandardPrjListItem, .Content2 = myDropObjMA, .Content3 = dtmDropSlotDate, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                        RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)
                    End If
                End If
            ElseIf AppSettings.DragEventFromDataGridMitarbeiter Then
                AppSettings.DragEventFromDataGridMitarbeiter = False
                ' Employees can only be dropped onto a project row, so a drop in the employee view
                ' ends here.
                If Not bolDropSlotIsModus1 Then Return ' Mitarbeiter kann nur bei Projekten zugeordnet werden!
                AppSettings.DragEventFromDataGridMitarbeiter = False
                If Not IsNothing(Main.DropMitarbeiter) Then
                    Dim prjResource As ProjektResource = Nothing
                    ' The resources are read as an ObservableCollection; an empty one ends the
                    ' drop before the cast below.
                    If DirectCast(myDropSlotWochenplanung.Resources, System.Collections.ObjectModel.ObservableCollection(Of Object)).Count = 0 Then
                        Return
                    Else
                        prjResource = CType(DirectCast(myDropSlotWochenplanung.Resources, System.Collections.ObjectModel.ObservableCollection(Of Object))(0), ProjektResource)
                    End If

                    Dim strDropObjPrjNr As String = prjResource.PrjNr
                    Dim bolDropObjRep As Boolean = prjResource.Reparatur
                    ' Searches for the target project on exactly the drop day. A match skips
                    ' straight to the single InsertMA event further down.
                    Dim myWoPlPrjListItem As DataObjectProjekt = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = strDropObjPrjNr And f.Reparatur = bolDropObjRep And f.PrjStart = dtmDropSlotDate)))
                    If IsNothing(myWoPlPrjListItem) Then
                        ' A work order row may have no week-plan entry yet. Its key is "R" or "P"
                        ' plus the project number; for example, repair 4711 gives "R4711".
                        If prjResource.Arbeitsauftrag Then
                            'Projekt-Wochenplan/Arbeitsauftrag kann nicht kopiert werden....ist noch nicht vorhanden, muss zuerst angelegt werden!!!
                            Dim myWoPlArbeitsaufListItem As ArbeitsauftragViewModel = WochenplanungProjekt.ArbAufTermine.Find(Function(f As ArbeitsauftragViewModel) CBool(f.AuftragKey = If(prjResource.Reparatur, "R", "P") & prjResource.PrjNr))
                            If Not IsNothing(myWoPlArbeitsaufListItem) Then
                                If Not IsNothing(myWoPlArbeitsaufListItem.Dokument) Then
                                    'Neues Projekt mit Namen des zuzuordnenden Arbeitsauftrags anlegen.
                                    Dim strErrMsg As String = String.Empty
                                    ' The helper reports failure only through strErrMsg; an empty
                                    ' string means the project was created.
                                    InsertProjektFromArbAuf(strDropObjPrjNr, bolDropObjRep, myWoPlArbeitsaufListItem, strErrMsg)
                                    If Not String.IsNullOrEmpty(strErrMsg) Then
                                        Common.VB.Dialogs.CdMsgBox.ShowMsg(strErrMsg, $"Fehler beim Anlegen des Projekts:{strDropObjPrjNr}", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                        Return
                                    Else
                                        ' Adds a local entry with no positions for the drop day,
                                        ' so the lookup below finds the project.
                                        Dim myNewPrj As DataObjectProjekt = New DataObjectProjekt() With {
                                              .Aktiviert = True,
                                              .Arbeitsauftrag = False, .BauleiterName = String.Empty, .BauleiterPersNr = String.Empty, .ItemsSource = New List(Of DataObjectProjektPosition), .PrjNr = strDropObjPrjNr, .Reparatur = bolDropObjRep, .PrjStart = dtmDropSlotDate
                                            }
                                        WochenplanungProjekt.WochenplanungList.Add(myNewPrj)
                                    End If
                                End If
                            End If
                        End If
                        ' Matches by number and repair flag on any date and takes the first entry
                        ' found. It is deep-copied so changing PrjStart does not move the stored
                        ' entry.
                        Dim myWoPlLoadMyProject As DataObjectProjekt = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = strDropObjPrjNr And f.Reparatur = bolDropObjRep)))
                        If Not IsNothing(myWoPlLoadMyProject) Then
                            Dim myWoPlPrj As DataObjectProjekt = DataObjectProjekt.DeepCopyDataObjectProjekt(myWoPlLoadMyProject)
                            myWoPlPrj.PrjStart = dtmDropSlotDate
                            ' Two events are raised in this order: first the project copy for the
                            ' drop day, then the employee referencing that same copy.
                            Dim eWocheSource1 As New WoPlAction With {.Action = WoPlAction.Actions.InsertProjekt, .Content1 = myWoPlPrj, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                            RaiseEvent UpdateAfterDragDrop(eWocheSource1, EventArgs.Empty)
                            Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.InsertMA, .Content1 = myWoPlPrj, .Content2 = Main.DropMitarbeiter}
                            RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)
                            Return
                        End If
                        ' Reached when the project has no week-plan entry on any date.
                        MessageBox.Show($"Für die Zuordnung von Mitarbeitern muss an dem entsprechenden Tag ({dtmDropSlotDate.ToString("dd.MM.yy")}) ein Projekt vorliegen.", "prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    'Mitarbeiter ist zuzuordnen...prüfe ob im WL das Projekt schon vorhanden ist...wenn ja fürg Projekt-Mitarbeiter hinzu...
                    Dim eWocheSource0 As New WoPlAction With {.Action = WoPlAction.Actions.InsertMA, .Content1 = myWoPlPrjListItem, .Content2 = Main.DropMitarbeiter, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                    RaiseEvent UpdateAfterDragDrop(eWocheSource0, EventArgs.Empty)

                    Main.DropMitarbeiter = Nothing
                Else
                    Return
                End If
            ElseIf AppSettings.DragEventFromDataGridFahrzeugMaschine Then
                AppSettings.DragEventFromDataGridFahrzeugMaschine = False
                If Not IsNothing(Main.DropFahrzeugMaschine) Then
                    If myDropSlotWochenplanung.Resources.Count = 0 Then
                        Return
                    Else
                        ' In the project view, the project must already be planned on the drop day
                        ' before a vehicle or machine can be assigned.
                        If bolDropSlotIsModus1 Then
                            Dim prjResource As ProjektResource = CType(myDropSlotWochenplanung.Resources(0), ProjektResource)
                            Dim strDropObjPrjNr As String = prjResource.PrjNr
                            Dim bolDropObjRep As Boolean = prjResource.Reparatur
                            Dim myWoPlPrjListItem As DataObjectProjekt = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = strDropObjPrjNr And f.Reparatur = bolDropObjRep And f.PrjStart = dtmDropSlotDate)))
                            If IsNothing(myWoPlPrjListItem) Then
                                MessageBox.Show($"Für die Zuordnung von Fahrzeugen bzw. Maschinen muss an dem entsprechenden Tag ({dtmDropSlotDate.ToString("dd.MM.yy")}) ein Projekt vorliegen.", "prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                Return
                            End If
                            ' Here Content1 is a single DataObjectProjekt, while the employee-view
                            ' branch below sends a list.
                            Dim eWocheSource1 As New WoPlAction With {.Action = WoPlAction.Actions.InsertFzMs, .Content1 = myWoPlPrjListItem, .Content2 = Main.DropFahrzeugMaschine, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                            RaiseEvent UpdateAfterDragDrop(eWocheSource1, EventArgs.Empty)
                        Else
                            'Fahrzeug bzw. Maschine kann nur für ein Projekt zugeordnet werden.Wenn ein Mitarbeiter am target Tag an unterschiedlichen Projekten arbeitet muss 
                            'der Anwender zuerst ein Projekt auswählen.Danach kann die Zuordnung stattfinden!
                            Dim myDropObjMA As MitarbeiterResource = CType(myDropSlotWochenplanung.Resources(0), MitarbeiterResource)
                            Dim dtmDropObjStart As Date = myDropSlotWochenplanung.Start
                            Dim myWoPlPrjLists As New List(Of DataObjectProjekt)
                            For Each foundMyPrjs As DataObjectProjekt In WochenplanungMitarbeiter.WochenplanungList
                                Dim myWoPlPrjMAListItem As DataObjectProjektPosition = foundMyPrjs.ItemsSource.Find(Function(f As DataObjectProjektPosition) (CBool(f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = myDropObjMA.Nummer And f.Datum = dtmDropObjStart)))
                                If Not IsNothing(myWoPlPrjMAListItem) Then
                                    myWoPlPrjLists.Add(New DataObjectProjekt With {.PrjNr = myWoPlPrjMAListItem.PrjNr, .Reparatur = myWoPlPrjMAListItem.ProjektzuordnungReparatur, .PrjStart = foundMyPrjs.PrjStart, .Suchbegriff = foundMyPrjs.Suchbegriff})
                                End If
                            Next
                            ' With zero projects a message is shown; with one, that list is sent
                            ' as is; with several, the user chooses in a dialog.
                            Dim intCount As Integer = myWoPlPrjLists.Count
                            If intCount = 0 Then
                                MessageBox.Show($"Für die Zuordnung von Fahrzeugen bzw. Geräten muss an dem entsprechenden Tag ({dtmDropSlotDate.ToString("dd.MM.yy")}) ein Projekt vorliegen.", "prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                Return
                            ElseIf intCount = 1 Then
                                Dim eWocheSource1 As New WoPlAction With {.Action = WoPlAction.Actions.InsertFzMs, .Content1 = myWoPlPrjLists, .Content2 = Main.DropFahrzeugMaschine, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                                RaiseEvent UpdateAfterDragDrop(eWocheSource1, EventArgs.Empty)
                            ElseIf intCount > 1 Then
                                ' Modal dialog; after confirmation the items marked IsSelected are
                                ' read back from its grid. Confirming with nothing marked sends an
                                ' empty list.
                                Dim selectvProj As ProjektAuswahl = New ProjektAuswahl(myWoPlPrjLists)
                                selectvProj.txbInfo.Text = $"Hinweis: am: {dtmDropObjStart.ToString("dd.MM.yyyy")} wurden dem Mitarbeiter: {myDropObjMA.DisplayName} mehrere Projekte zugeordnet. Welchen Projekten soll das Fahrzeug bzw. das Gerät zugeteilt werden?"
                                selectvProj.ShowDialog()
                                If Not selectvProj.Cancel Then
                                    Dim tmpPrjList As List(Of DataObjectProjekt) = CType(DirectCast(selectvProj.radgrdProjekte.ItemsSource, IEnumerable), List(Of DataObjectProjekt))
                                    Dim foundMyPrjsLst As List(Of DataObjectProjekt) = tmpPrjList.FindAll(Function(f As DataObjectProjekt) (CBool(f.IsSelected)))
                                    Dim eWocheSource1 As New WoPlAction With {.Action = WoPlAction.Actions.InsertFzMs,
                                                                              .Content1 = foundMyPrjsLst, .Content2 = Main.DropFahrzeugMaschine,
                                                                              .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                                    RaiseEvent UpdateAfterDragDrop(eWocheSource1, EventArgs.Empty)
                                End If
                            End If
                        End If
                    End If
                    ' Cleared after every path that reaches this point, including a cancelled
                    ' selection dialog.
                    Main.DropFahrzeugMaschine = Nothing
                Else
                    Return
                End If
            Else
                ' Daten eines vorhandenen Projekts bzw. Mitarbeiters wurde verschoben - Drag/Drop in GridView!
                Dim mySource = state.DestinationSlots

                If bolDropSlotIsModus1 Then
                    If mySource.Count > 0 Then
                        ' In the project view, the slot's resource is the target row and the
                        ' appointment's resource is the row it was dragged from.
                        Dim mySourceSlot = mySource(0)
                        Dim mySourceSlotProject As ProjektResource = CType(mySourceSlot.Resources(0), ProjektResource)
                        Dim appSource = CType(CType(mySourceSlot, DragDropSlot).Appointment, Appointment)
                        Dim myTargetSlotProject As ProjektResource = CType(appSource.Resources(0), ProjektResource)
                        Dim dataTemplateTarget = CType(mySourceSlot, DragDropSlot)

                        Dim dtmSourceSlotStartDate As Date = appSource.Start
                        Dim dtmDestinationSlotStartDate As Date = dataTemplateTarget.Start

                        ' Dropping back onto the same project and same day changes nothing.
                        If myTargetSlotProject.PrjNr = mySourceSlotProject.PrjNr And myTargetSlotProject.Reparatur = mySourceSlotProject.Reparatur And dtmSourceSlotStartDate = dtmDestinationSlotStartDate Then
                            Return
                        End If

                        ' Standard projects (number 99999999) cannot be moved.
                        If myTargetSlotProject.PrjNr = "99999999" Then
                            MessageBox.Show($"diese Funktion ist bei Standardprojekten (Urlaub, Krankheit etc.) nicht gültig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                        If Not myTargetSlotProject.PrjNr = mySourceSlotProject.PrjNr Then
                            MessageBox.Show($"diese Funktion ist nur innerhalb des gleichen Projekts gültig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                        If myTargetSlotProject.Arbeitsauftrag Then
                            MessageBox.Show($"diese Funktion ist bei Arbeitsaufträgen nicht zulässig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                        Dim myProject As DataObjectProjekt = WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = myTargetSlotProject.PrjNr And f.Reparatur = myTargetSlotProject.Reparatur And f.PrjStart = dtmSourceSlotStartDate)))
                        ' AppSettings.Projekte is replaced with a one-item list holding the entry
                        ' from the source day, for use by other code that reads AppSettings.
                        AppSettings.Projekte = New List(Of DataObjectProjekt)
                        AppSettings.Projekte.Add(myProject)
                        ' Refuses the move when the project already has an entry on the target
                        ' day, which would otherwise give two entries for one day.
                        If Not IsNothing(WochenplanungProjekt.WochenplanungList.Find(Function(f As DataObjectProjekt) (CBool(f.PrjNr = mySourceSlotProject.PrjNr And f.Reparatur = mySourceSlotProject.Reparatur And f.PrjStart = dtmDestinationSlotStartDate)))) Then
                            MessageBox.Show($"das Verlagern von Projekt: {myTargetSlotProject.PrjNr} ({myTargetSlotProject.Suchbegriff}) ist nicht möglich da das Projekt am: {dtmDestinationSlotStartDate.ToString("dd.MM.yy")} bereits zugeordnet wurde.", "prüfe Projektverlagerung...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                        ' Content1 and Content2 are the source and target project resources;
                        ' Content3 and Content4 are the old and new start dates.
                        Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.MoveProject, .Content1 = myTargetSlotProject, .Content2 = mySourceSlotProject, .Content3 = dtmSourceSlotStartDate, .Content4 = dtmDestinationSlotStartDate, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                        RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)

                        ' The appointment is moved on screen after the event. It takes the
                        ' whole-day range set by CanDrop.
                        appSource.Start = dataTemplateTarget.Start
                        appSource.End = dataTemplateTarget.End
                    End If
                ElseIf mySource.Count > 0 Then
                    Dim mySourceSlot = mySource(0)
                    Dim mySourceSlotMitarbeiter As MitarbeiterResource = CType(mySourceSlot.Resources(0), MitarbeiterResource)
                    Dim appSource = CType(CType(mySourceSlot, DragDropSlot).Appointment, Appointment)
                    Dim myTargetSlotMitarbeiter As MitarbeiterResource = CType(appSource.Resources(0), MitarbeiterResource)
                    Dim dataTemplateTarget As DragDropSlot = CType(mySourceSlot, DragDropSlot)

                    Dim dtmSourceSlotStartDate As Date = appSource.Start
                    Dim myDestinationSlotStartDate = dataTemplateTarget.Start

                    ' Employees are compared by DisplayName, not by number.
                    If (myTargetSlotMitarbeiter.DisplayName <> mySourceSlotMitarbeiter.DisplayName) Then
                        MessageBox.Show($"Diese Funktion ist nur für denselben Mitarbeiter gültig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    If CType(appSource.Resources(0), MitarbeiterResource).Arbeitsauftrag Then
                        MessageBox.Show($"diese Funktion ist bei Arbeitsaufträgen nicht zulässig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    ' Url holds the project key. A leading "R" marks a repair and the rest is the
                    ' number, so "R4711" gives a repair 4711 and "P4711" a non-repair 4711. A
                    ' one-character Url leaves the number empty.
                    If Not String.IsNullOrEmpty(appSource.Url) Then
                        Dim bolSourceSlotRepzuord As Boolean = False
                        Dim strSourceSlotProjektNr As String = String.Empty
                        If appSource.Url.StartsWith("R") Then bolSourceSlotRepzuord = True
                        If appSource.Url.Length > 1 Then strSourceSlotProjektNr = appSource.Url.Substring(1)
                        Dim myProject As DataObjectProjekt = WochenplanungMitarbeiter.WochenplanungList.Find(Function(f As DataObjectProjekt) CBool(f.PrjNr = strSourceSlotProjektNr And f.Reparatur = bolSourceSlotRepzuord And f.PrjStart = dtmSourceSlotStartDate))
                        If Not IsNothing(myProject) Then
                            Dim myPrjLohn = myProject.ItemsSource
                            For Each fc As DataObjectProjektPosition In myPrjLohn
                                ' Any employee position of that project entry with more than zero
                                ' hours blocks the move, not only this employee's positions.
                                If fc.Typ = Settings.PositionTyp.Mitarbeiter And fc.Stunden > 0 Then 'Lohnwerte aus der Nachkalkulation...
                                    MessageBox.Show($"Das Verlagern des Projekts: {myProject.PrjNr} ist ungültig da am: {dtmSourceSlotStartDate.ToString("dd.MM.yyyy")} bereits Lohnwerte verbucht wurden.", "prüfe Lohnwerte aus der Nachkalkulation...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Return
                                End If
                            Next
                        End If
                    End If

                    ' Unlike the project view, this MoveProject action carries the appointment's
                    ' UniqueId and the new start date only.
                    Dim eWocheSource As New WoPlAction With {.Action = WoPlAction.Actions.MoveProject, .Content1 = appSource.UniqueId, .Content2 = myDestinationSlotStartDate, .Source = If(bolDropSlotIsModus1, "WochenplanProjekt", "WochenplanMitarbeiter")}
                    RaiseEvent UpdateAfterDragDrop(eWocheSource, EventArgs.Empty)

                    appSource.Start = dataTemplateTarget.Start
                    appSource.End = dataTemplateTarget.End

                End If

            End If
        Catch ex As Exception
            ' Any failure in Drop ends here without rethrowing. Events raised before the failure
            ' stay raised.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the project record for a work order. It loads the existing data by its "R" or "P"
    ''' key, falls back to a new object holding only the number and repair flag, and takes the
    ''' document keywords as the search term. It then inserts the record. Every error is returned
    ''' through pstrErrMsg instead of being thrown.
    ''' </summary>
    Private Sub InsertProjektFromArbAuf(pstrPrjNr As String, pbolRep As Boolean,
                                        pAPIDoku As ArbeitsauftragViewModel, ByRef pstrErrMsg As String)
        Try
            ' pstrErrMsg is passed on by reference; a non-empty value after the call means the
            ' read failed.
            Dim tmpProjektList As List(Of DataObjectProjektAuswahlVelveLor) =
                PlanBZPData.GetDataProjektAuswahlVelveLor(pbolRep, pstrErrMsg, $"{If(pbolRep, "R", "P")}{pstrPrjNr}", False)
            If Not String.IsNullOrEmpty(pstrErrMsg) Then
                ' The inner message is wrapped, but the Catch below returns only the outer message
                ' text.
                Throw New Exception($"Fehler beim Lesen des Velvelor-Projekts aus der Datenbank (Projekt-Nr.: {pstrPrjNr})", New Exception(pstrErrMsg))
            End If

            ' A null or empty result leads to the fallback object below.
            Dim myWindPrj As DataObjectProjektAuswahlVelveLor = If(Not tmpProjektList Is Nothing, tmpProjektList.FirstOrDefault, Nothing)
            If IsNothing(myWindPrj) Then
                myWindPrj = New DataObjectProjektAuswahlVelveLor() With {.PrjNr = pstrPrjNr, .Reparatur = pbolRep}
            End If

            'Suchbegriff setzen
            If Not String.IsNullOrWhiteSpace(pAPIDoku.Dokument.Schlagworte) Then
                myWindPrj.PrjSuchbegriff = pAPIDoku.Dokument.Schlagworte
            End If
            PlanBZPData.InsertProjektVelveLor(myWindPrj, 0, String.Empty, String.Empty, Nothing, Nothing, True)

        Catch ex As Exception
            ' The caller sees this text as its strErrMsg and shows it in the error dialog.
            pstrErrMsg = ex.Message
        End Try
    End Sub

    Public Shared Property WochenplanungHasChanges As Boolean = False

End Class
