' Applies the drag-and-drop actions of the day planning to the shared in-memory plan
' AppSettings.Projekte: projects are added to or removed from the plan, staff members, vehicles
' and machines are placed into projects, moved between them or deleted, and derived figures such
' as project references and staff utilisation are recomputed. The editing methods change the
' project objects and let the control that received the drop, either Main or ProjektAnsicht,
' refresh its view. Where positions change, they also store the project for
' AppSettings.SelectedDate through PlanData.ProjektData.SetDataProjekt. The methods share two
' conventions: project number 99999999 is the standard project, and a staff position with Nummer
' 9999 named Vorplanung is a placeholder that keeps a project with vehicles or machines staffed.
' Errors raised inside the Try blocks are shown with CdMsgBox.ShowErr instead of being passed to
' the caller.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports DataObjects
Imports Microsoft.VisualBasic.CompilerServices
Imports Telerik.Windows.Controls

''' <summary>
''' Has no fields or instance members; every method is Shared and works on AppSettings,
''' PlanData.ProjektData and the controls of the application's main window, so all calls act on one
''' global day plan.
''' </summary>
Public Class DragDropActions

#Region "Projekte"

    ''' <summary>
    ''' Projekt anlegen
    ''' </summary>
    ''' <param name="pobjControl"></param>
    ''' <param name="pstrPrjNr"></param>
    ''' <param name="pbolReparatur"></param>
    ''' <param name="pbolDialog"></param>
    ''' <remarks></remarks>
    Public Shared Sub ProjektAddNew(ByVal pobjControl As Object, ByVal pbolAddNew As Boolean, pstrPrjNr As String, ByVal pbolReparatur As Boolean, Optional pbolDialog As Boolean = True)

        ' With pbolAddNew True, the project identified by pstrPrjNr and pbolReparatur is added to
        ' AppSettings.Projekte; with False, a project with that number is removed. The cast of
        ' Application.Current.MainWindow to Main sits outside the Try block, so any other main
        ' window type makes the InvalidCastException reach the caller.
        Dim objMainWindow As Main = CType(System.Windows.Application.Current.MainWindow, Main)
        Dim bolDataChanged As Boolean

        Try

            ' bolDataChanged decides whether the view is refreshed at the end; only the paths that
            ' add, re-sort or remove a project set it.
            bolDataChanged = False
            If pbolAddNew Then

                ' The standard project 99999999 is built from fixed values with an empty position
                ' list, without consulting the master list AppSettings.ProjektList and without
                ' writing to the database.
                If pstrPrjNr = "99999999" Then
                    'Standardprojekt wurde angelegt
                    AppSettings.Projekte.Add(New DataObjectProjekt With {.Suchbegriff = "", .Kunde = "", .PrjBezeichnung = "Standardprojekt", .PrjNr = "99999999", .Reparatur = False, .ItemsSource = New List(Of DataObjects.DataObjectProjektPosition)})
                    bolDataChanged = True
                Else
                    'suche Projektdaten
                    Dim objProjektDaten = AppSettings.ProjektList.Find(Function(f) f.PrjNr = pstrPrjNr And f.Reparatur = pbolReparatur)
                    ' A number and repair flag that are not in AppSettings.ProjektList leave
                    ' everything unchanged: bolDataChanged stays False and no refresh follows.
                    If IsNothing(objProjektDaten) = False Then

                        'wenn Projekt keine PLZ enthält dann DialogBox private Wetterdaten öffnen
                        If String.IsNullOrEmpty(objProjektDaten.PLZ) Then
                            ' The postcode prompt is only shown when pbolDialog is True; answering
                            ' No, or passing False, continues with the creation, so a missing PLZ
                            ' never blocks the add.
                            If pbolDialog = True Then
                                If MessageBox.Show("Projekt: " & objProjektDaten.PrjNr & " (" & objProjektDaten.Suchbegriff & ") wurde keine PLZ zugeordnet." & vbNewLine &
                               "Ohne PLZ können keine Wetterdaten abgefragt werden." & vbNewLine &
                               "Projektdaten öffnen?", "Info Wetterdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                    ' ProjektBearbeiten runs before the project has been added to
                                    ' AppSettings.Projekte; the add below only happens after this
                                    ' call has returned.
                                    objMainWindow.ProjektBearbeiten()
                                End If
                            End If
                        End If
                        'Projekt anlegen
                        Dim lstProjektPositionen As New List(Of DataObjectProjektPosition)

                        ' When the master data names a site manager in BauleiterPersNr, a first
                        ' position for that person is prepared. The person must be found in
                        ' AppSettings.Mitarbeiter and be Aktiv; otherwise the project starts with
                        ' an empty position list.
                        If String.IsNullOrEmpty(objProjektDaten.BauleiterPersNr) = False Then
                            'Bauleiter als Standard Eintrag aufnehmen
                            Dim objBauleiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(f) f.Nummer = objProjektDaten.BauleiterPersNr)
                            If IsNothing(objBauleiter) = False AndAlso objBauleiter.Aktiv Then
                                'Kopfbild für zweites Image Projekt Bauleiter
                                Dim strImage2 As String = "/WinPlaner;component/Graphics/bauleiter_16.png"
                                ' The manager position gets BL True, a fresh GUID, the column
                                ' headers from My.Settings, an empty BZPGUID, FM_Index 0 and a new
                                ' wage-type list from GetNewLohnartenInstance(True); its Nummer
                                ' and Typ come from the staff record.
                                Dim objProjektPosition As New DataObjectProjektPosition With
                                            {.BL = True, .BZPGUID = String.Empty, .ColBez1 = My.Settings.ProjektColHeader1, .ColBez2 = My.Settings.ProjektColHeader2,
                                             .FM_Index = 0, .GUID = Guid.NewGuid.ToString, .Image = strImage2, .IsBLTLVisible = True, .Name = objBauleiter.Name1,
                                             .NM = True, .Nummer = objBauleiter.Nummer, .PrjNr = objProjektDaten.PrjNr, .ProjekteStandard = Nothing, .ProjektStandardSelectedIndex = 0,
                                             .Projektzuordnung = String.Empty, .ProjektzuordnungReparatur = False, .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(True),
                                             .StdPrjIndex = 0, .StdPrjBezeichnung = String.Empty, .Stunden = 0, .TL = False, .Typ = objBauleiter.Typ, .VM = True}

                                'Gesamtstunden ermitteln
                                Dim sngStunden As Single = 0
                                ' Stunden becomes the sum of the positive hours in StdLohnart;
                                ' zero or negative entries are skipped. Example: entries with 2, 0
                                ' and -1 hours give Stunden = 2.
                                For Each objItem In objProjektPosition.StdLohnart
                                    If objItem.Stunden > 0 Then
                                        sngStunden += objItem.Stunden
                                    End If
                                Next
                                objProjektPosition.Stunden = sngStunden

                                lstProjektPositionen.Add(objProjektPosition)
                            End If
                        End If
                        'Projekt nur hinzufügen wenn nicht bereits vorhanden!
                        If IsNothing(AppSettings.Projekte.Find(Function(f) f.PrjNr = pstrPrjNr And f.Reparatur = pbolReparatur)) Then
                            ' The project is only added when no entry with the same PrjNr and
                            ' Reparatur exists yet. A repeated call for an existing project does
                            ' not replace its positions, but still re-sorts the list, may write
                            ' the project and refreshes the view.
                            Dim objProjekt As New DataObjectProjekt
                            objProjekt.MapFrom(objProjektDaten)
                            objProjekt.ItemsSource = lstProjektPositionen
                            ' After this add, AppSettings.Projekte is replaced by a new sorted
                            ' list: pinned projects first, then the standard project 99999999 (a
                            ' True key comes first in a descending sort), then ascending PrjStart,
                            ' then PrjNr. Example: an unpinned project with an early start sorts
                            ' after an unpinned standard project but before an unpinned project
                            ' that starts later. A reference to the old list object does not see
                            ' the new order.
                            AppSettings.Projekte.Add(objProjekt)
                        End If

                        'Projekte sortieren
                        AppSettings.Projekte = AppSettings.Projekte.
                                               OrderByDescending(Function(f) f.Pinned).
                                               ThenByDescending(Function(f) f.PrjNr = "99999999").
                                               ThenBy(Function(f) f.PrjStart).
                                               ThenBy(Function(f) f.PrjNr).ToList

                        'Projekt in Datenbank schreiben
                        If lstProjektPositionen.Count > 0 Then
                            ' The database write only happens when the manager position was
                            ' created; a project added without positions is not written here.
                            ' Nothing is passed for the GUID argument.
                            PlanData.ProjektData.SetDataProjekt(pstrPrjNr, pbolReparatur, AppSettings.SelectedDate, Nothing)
                        End If
                        ' Set even when the project already existed, so the project is still
                        ' refreshed, scrolled to and framed in the view.
                        bolDataChanged = True
                    End If
                End If

            Else
                'Projekt löschen
                For Each objItem As DataObjectProjekt In AppSettings.Projekte
                    ' Removal matches PrjNr only, not Reparatur, so of a project and its repair
                    ' variant with the same number, the one met first in the list is taken.
                    If objItem.PrjNr = pstrPrjNr Then
                        'Projekt löschen
                        Dim bolDelete As Boolean = True
                        ' Confirmation is only asked when the project still holds positions; an
                        ' empty project is removed without a prompt.
                        If objItem.ItemsSource.Count > 0 Then
                            If MessageBox.Show("Projekt: " & objItem.PrjBezeichnung & " aus der Tagesplanung löschen?", "Projekt löschen...",
                                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                                bolDelete = False
                            End If
                        End If
                        If bolDelete Then
                            ' Exit For follows the Remove directly; continuing a For Each over a
                            ' List after removing from it would throw on the next iteration.
                            AppSettings.Projekte.Remove(objItem)
                            bolDataChanged = True
                        Else
                            ' When the user keeps the project, its row in radgrdProjekte is marked
                            ' IsSelected and the grid is rebound so the mark shows. bolDataChanged
                            ' stays False, so no refresh follows.
                            For Each objProjekt As DataObjectProjekt In objMainWindow.radgrdProjekte.ItemsSource
                                If objProjekt.PrjNr = pstrPrjNr Then
                                    objProjekt.IsSelected = True
                                    objMainWindow.radgrdProjekte.Rebind()
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For
                    End If
                Next
            End If

            ' pobjControl is typed Object, so SetProjektDataIntoView and the other members are
            ' late-bound calls resolved at run time. Only Main also scrolls to and frames the
            ' project, and only when pstrPrjNr is not empty; other control types get no refresh.
            If bolDataChanged Then
                'Data in view anzeigen
                If TypeOf pobjControl Is Main Then
                    pobjControl.SetProjektDataIntoView()
                    If String.IsNullOrEmpty(pstrPrjNr) = False Then
                        objMainWindow.BringProjektIntoVisibleView(pstrPrjNr)
                        objMainWindow.BorderlineProjekt(pstrPrjNr, pbolReparatur)
                    End If
                ElseIf TypeOf pobjControl Is ProjektAnsicht Then
                    pobjControl.SetProjektDataIntoView()
                End If

            End If

        Catch ex As Exception
            ' Exceptions raised inside the Try are shown and not rethrown; changes already made to
            ' AppSettings.Projekte before the failure remain in place.
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Projektposition von einem Projekt in ein anderes verschieben
    ''' </summary>
    ''' <param name="pobjControl"></param>
    ''' <param name="pSource"></param>
    ''' <remarks></remarks>
    Public Shared Sub ProjektPositionMove(ByVal pobjControl As Object, ByVal pSource As Object, e As EventArgs)

        ' Moves the dropped position from the project that holds it to the project named by its
        ' Projektzuordnung and ProjektzuordnungReparatur. The sequence is: reject placeholder and
        ' same-project moves, reject a duplicate in the target, validate, remove and write the
        ' source, then adapt the position to the target, add it and write the target.
        Try

            ' Any other kind of drag source is ignored without a message.
            If TypeOf pSource Is DataObjectProjektPosition Then

                Dim objSourceProjektPosition As DataObjectProjektPosition = CType(pSource, DataObjectProjektPosition)

                ' Nummer 9999 marks the Vorplanung placeholder that ProjektPositionAddNew and
                ' ProjektPositionDelete create; placeholders stay in their project.
                If objSourceProjektPosition.Nummer = "9999" Then
                    MessageBox.Show("vorgeplante Mitarbeiter dürfen nicht verschoben werden.", "ungültige Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                ' The source project is located through the position's GUID and can be Nothing
                ' when the GUID is not found; the removal part is then skipped and the position is
                ' only added to the target. The target comes from AppSettings.Projekte by the
                ' Projektzuordnung fields carried by the position.
                Dim objPrjFrom = PlanData.ProjektData.GetProjektFromGUID(objSourceProjektPosition.GUID)
                Dim objPrjTo As DataObjectProjekt = AppSettings.Projekte.Find(Function(f) f.PrjNr = objSourceProjektPosition.Projektzuordnung And
                                                                                           f.Reparatur = objSourceProjektPosition.ProjektzuordnungReparatur)
                'gleiches Projekt nicht verschieben
                If IsNothing(objPrjFrom) = False AndAlso objPrjFrom.PrjNr = objPrjTo.PrjNr AndAlso objPrjFrom.Reparatur = objPrjTo.Reparatur Then Exit Sub

                ' bolFound tells whether the target already holds the same resource: staff (Typ 0)
                ' are compared by Nummer, vehicles and machines (Typ 1 and 2) by FM_Index.
                ' Example: a truck with FM_Index 12 is a duplicate if any target position has
                ' FM_Index 12, whatever its name. Positions of other Typ values never count as
                ' duplicates.
                Dim bolFound As Boolean = False
                For Each objPrjPosTo In objPrjTo.ItemsSource
                    Select Case objSourceProjektPosition.Typ
                        Case 0
                            If objPrjPosTo.Nummer = objSourceProjektPosition.Nummer Then
                                bolFound = True
                                Exit For
                            End If
                        Case 1, 2
                            If objPrjPosTo.FM_Index = objSourceProjektPosition.FM_Index Then
                                bolFound = True
                                Exit For
                            End If
                    End Select
                Next

                ' The removal part runs only when the source project is known and the target has
                ' no duplicate. The object removed from the source is looked up again by GUID, so
                ' it may be another instance than pSource; hours are checked on that object but
                ' reset on pSource.
                If IsNothing(objPrjFrom) = False AndAlso bolFound = False Then

                    Dim objProjektPosition As DataObjectProjektPosition = objPrjFrom.ItemsSource.Find(Function(f) f.GUID = objSourceProjektPosition.GUID)

                    If IsNothing(objProjektPosition) = False Then


                        ' The staff checks below apply only to Typ Mitarbeiter; vehicles and
                        ' machines go straight to the hours check.
                        If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                            'Typ Mensch -> verschieben checken
                            'Standardprojekt löschen zulässig
                            If objPrjFrom.PrjNr = "99999999" And objPrjTo.PrjNr <> "99999999" Then
                                'verschieben nach ...
                                'checken ob Mitarbeiter für Plantafel verbucht werden kann
                                Dim objMitarbeiter = AppSettings.MitarbeiterAll.Find(Function(f) f.Nummer = objSourceProjektPosition.Nummer)
                                ' Leaving the standard project for a real project requires the
                                ' person in AppSettings.MitarbeiterAll to be Aktiv; an inactive
                                ' person may only stay in the standard project. A person not found
                                ' in MitarbeiterAll is not blocked.
                                If IsNothing(objMitarbeiter) = False AndAlso objMitarbeiter.Aktiv = False Then
                                    MessageBox.Show(objMitarbeiter.Name1 & " ist in VelveLor als inaktiv für Planer/BZP definiert " &
                                                    "und darf nur dem Standardprojekt zugerordnet werden. ", "ungültige Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                            End If

                            'letzten Mitarbeiter in Standardprojekt sichern
                            'wenn letzter BL/TL dann verschieben verbieten
                            If objPrjFrom.ItemsSource.FindAll(Function(fc) fc.Typ = Settings.PositionTyp.Mitarbeiter).Count = 1 Then
                                ' A project must keep a staff position while it holds anything
                                ' else. Example: a source with this one staff member and two
                                ' trucks has ItemsSource.Count 3, so the move is refused; a source
                                ' holding only this staff member (Count 1) may be emptied. With
                                ' several staff in the source the check does not apply.
                                If objPrjFrom.ItemsSource.Count <> 1 Then
                                    'Mitarbeiter: Bauleiter oder Teamleader ist letzter Mitarbeiter!
                                    MessageBox.Show("Für die Bauphase (im Bauzeitenplaner) ist es erforderlich, dass min. ein Mitarbeiter zugerordnet wird.",
                                                    "prüfe Mitarbeiterbesetzung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                            End If

                        End If

                        'zugeordnete Stunden checken
                        If objProjektPosition.Stunden > 0 Then
                            ' Booked hours trigger a confirmation; Cancel ends the move before
                            ' anything has changed. On OK the stored wage values of this person
                            ' and source project are deleted for AppSettings.SelectedDate only, as
                            ' start and end date are the same, and the in-memory total and every
                            ' positive wage-type entry are zeroed.
                            If MessageBox.Show("Achtung: " & "auf das Projekt: " & objPrjFrom.PrjNr & " wurden bereits: " &
                                          objSourceProjektPosition.Stunden.ToString("0.00") & " Stunden auf den Mitarbeiter: " & objSourceProjektPosition.Name & " verbucht." & vbNewLine &
                                          "Wenn Sie den Mitarbeiter verschieben werden diese Stunden in der Nachkalkulation gelöscht.",
                                          "prüfe Lohnwerte...", MessageBoxButton.OKCancel, MessageBoxImage.Question) = MessageBoxResult.Cancel Then Exit Sub

                            'Stunden zurücksetzen
                            'alle Lohnwerte innerhalb der Bauphase zurücksetzen
                            PlanData.ProjektData.DeleteLohnwerteMitarbeiterProjektDatumSelektiv(objSourceProjektPosition.Nummer, objPrjFrom.PrjNr, objPrjFrom.Reparatur,
                                                                                            AppSettings.SelectedDate, AppSettings.SelectedDate)
                            objSourceProjektPosition.Stunden = 0
                            For Each objStunden In objSourceProjektPosition.StdLohnart
                                If objStunden.Stunden > 0 Then
                                    objStunden.Stunden = 0
                                End If
                            Next

                        End If

                        'löschen
                        objPrjFrom.ItemsSource.Remove(objProjektPosition)
                        'Data in view anzeigen
                        If TypeOf pobjControl Is Main Then
                            ' The source view is refreshed and written before the position is
                            ' added to the target, so both the source and the target are written
                            ' in separate calls.
                            pobjControl.SetProjektDataIntoView(objPrjFrom.PrjNr, objPrjFrom.Reparatur)
                        ElseIf TypeOf pobjControl Is ProjektAnsicht Then
                            pobjControl.SetProjektDataIntoView(objPrjFrom.PrjNr, objPrjFrom.Reparatur)
                        End If

                        'Projektdata schreiben, auch die BZPGUID löschen
                        PlanData.ProjektData.SetDataProjekt(objPrjFrom.PrjNr, objPrjFrom.Reparatur, AppSettings.SelectedDate, objProjektPosition.GUID)

                        'wenn Projektposition letzter Mitarbeiter war, dabei BZP_GUID löschen
                        If objPrjFrom.ItemsSource.Count = 0 Then
                            ' When the move emptied the source project, its BZP GUID, taken from
                            ' the moved position, is deleted through BZPInterface.
                            BZPInterface.BZPGUID_Delete(objSourceProjektPosition.BZPGUID)
                        End If

                    End If
                End If

                'hinzufügen
                If bolFound = False Then
                    ' From here the position belongs to the target: PrjNr takes the target number
                    ' and Projektzuordnung is cleared, while ProjektzuordnungReparatur keeps the
                    ' target's repair flag and is used for the refresh and the write below.
                    objSourceProjektPosition.PrjNr = objSourceProjektPosition.Projektzuordnung
                    objSourceProjektPosition.Projektzuordnung = Nothing
                    ' The BL/TL controls are hidden for staff entering the standard project and
                    ' shown again for staff leaving it; moves between two real projects leave
                    ' IsBLTLVisible unchanged.
                    If objSourceProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter AndAlso
                        objSourceProjektPosition.IsBLTLVisible = True AndAlso
                        objPrjTo.PrjNr = "99999999" Then
                        objSourceProjektPosition.IsBLTLVisible = False
                    ElseIf objSourceProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter AndAlso
                        objSourceProjektPosition.IsBLTLVisible = False AndAlso
                        IsNothing(objPrjFrom) = False AndAlso
                        objPrjFrom.PrjNr = "99999999" Then
                        objSourceProjektPosition.IsBLTLVisible = True
                    End If

                    ' The standard-project slot depends on the type: staff entering 99999999 get
                    ' StdPrjIndex 1000, vehicles and machines 1004, each with the label from
                    ' AppSettings.GetStdProjektBezeichnung and the selectable list
                    ' ProjektListStandard. A real target resets the slot to 0, the label to empty,
                    ' the selected index to -1 and the list to Nothing, so no slot is carried out
                    ' of the standard project.
                    If objSourceProjektPosition.PrjNr = "99999999" AndAlso objSourceProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                        'StdPrjIndex zurücksetzen, falls Stdprojekt
                        objSourceProjektPosition.StdPrjIndex = 1000
                        objSourceProjektPosition.StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, "", "")
                        objSourceProjektPosition.ProjektStandardSelectedIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(1000)
                        objSourceProjektPosition.ProjekteStandard = AppSettings.ProjektListStandard
                    End If
                    If objSourceProjektPosition.PrjNr = "99999999" AndAlso (objSourceProjektPosition.Typ = Settings.PositionTyp.Fahrzeug Or objSourceProjektPosition.Typ = Settings.PositionTyp.Maschine) Then
                        'Standard Bezeichnung für Fahrzeug/Maschinen im STANDARDPROJEKT eintragen
                        'StdPrjIndex zurücksetzen, falls Stdprojekt
                        objSourceProjektPosition.StdPrjIndex = 1004
                        objSourceProjektPosition.StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(1004, "", "")
                        objSourceProjektPosition.ProjektStandardSelectedIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(1004)
                        objSourceProjektPosition.ProjekteStandard = AppSettings.ProjektListStandard
                    End If
                    If objSourceProjektPosition.PrjNr <> "99999999" Then
                        'StdPrjIndex zurücksetzen, falls kein Stdprojekt
                        objSourceProjektPosition.StdPrjIndex = 0
                        objSourceProjektPosition.StdPrjBezeichnung = String.Empty
                        objSourceProjektPosition.ProjektStandardSelectedIndex = -1
                        objSourceProjektPosition.ProjekteStandard = Nothing
                    End If
                    ' The position is added only after all its fields are adapted, so the refresh
                    ' below shows the target state.
                    objPrjTo.ItemsSource.Add(objSourceProjektPosition)
                    'Data in view anzeigen
                    If TypeOf pobjControl Is Main Then
                        ' Both Main and ProjektAnsicht refresh and frame the target project here;
                        ' the repair flag comes from ProjektzuordnungReparatur, as PrjNr now holds
                        ' only the number.
                        pobjControl.SetProjektDataIntoView(objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur)
                        pobjControl.BorderlineProjekt(objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur)
                    ElseIf TypeOf pobjControl Is ProjektAnsicht Then
                        pobjControl.SetProjektDataIntoView(objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur)
                        pobjControl.BorderlineProjekt(objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur)
                    End If

                    'Lohnwerte löschen falls gebucht und Projekt neu: löschen der Werte? da gleicher Mitarbeiter hier nicht dargestellt! Vorplanung zurücksetzen
                    Dim bolStundenDeleted As Boolean = False

                    'Mitarbeiter von Standardprojekt in Kundenprojekt verschieben -> Lohnwerte löschen
                    If objSourceProjektPosition.PrjNr = "99999999" And objSourceProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                        'vorher zugeordnete Stunden löschen
                        For Each objLohnarten In objSourceProjektPosition.StdLohnart
                            ' Staff placed into the standard project lose all wage-type hours,
                            ' because standard projects use fixed wage types. Every entry is
                            ' zeroed; bolStundenDeleted only records whether one of them had
                            ' positive hours, which decides whether the notice below appears.
                            If objLohnarten.Stunden > 0 Then
                                bolStundenDeleted = True
                            End If
                            objLohnarten.Stunden = 0
                        Next
                        objSourceProjektPosition.Stunden = 0
                        ' The notice names the source project number, or an empty text when the
                        ' source project was not found.
                        If bolStundenDeleted Then
                            MessageBox.Show("Für " & objSourceProjektPosition.Name & " wurden bereits Lohnwerte auf das Projekt: " & If(IsNothing(objPrjFrom), String.Empty, objPrjFrom.PrjNr) &
                                        " verbucht." & vbNewLine &
                                        "Da Standardprojekten feste Lohnarten zugeordnet werden, werden die bereits verbuchten Lohnwerte jetzt zurückgesetzt.",
                                        "Lohnwerte...", MessageBoxButton.OK, MessageBoxImage.Information)
                        End If
                    End If

                    'in Datenbank schreiben, Achtung Historie beachten! ( MIN (ProjektDatum|BZPStichtag)
                    'BZP_GUID eintragen wenn nicht vorhanden
                    Dim strBZP_GUID As String = BZPInterface.BZPGUID_GetPrjStichtag(AppSettings.SelectedDate, objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur)
                    ' The target's BZP GUID for the selected date is looked up; when none exists a
                    ' new GUID is created, so the write of the target always carries a non-empty
                    ' BZP GUID.
                    If String.IsNullOrEmpty(strBZP_GUID) Then strBZP_GUID = System.Guid.NewGuid.ToString
                    PlanData.ProjektData.SetDataProjekt(objSourceProjektPosition.PrjNr, objSourceProjektPosition.ProjektzuordnungReparatur,
                                                    AppSettings.SelectedDate, Nothing, strBZP_GUID)
                Else
                    ' Reached when bolFound is True: the removal part was skipped too, so the
                    ' position stays unchanged in its source project.
                    MessageBox.Show(objSourceProjektPosition.Name & " wurde bereits dem Projekt: " & objSourceProjektPosition.Projektzuordnung & " zugeordnet.",
                                    "prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Mitarbeiter oder Fahrzeug/Maschine einem Projekt zuordnen
    ''' </summary>
    ''' <param name="pobjControl"></param>
    ''' <param name="pSource"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub ProjektPositionAddNew(ByVal pobjControl As Object, ByVal pSource As Object, e As EventArgs)

        ' Adds the dropped staff member or vehicle/machine to the project named by its
        ' Projektzuordnung. For staff the drop may stand for several people, either all staff of
        ' the selected Kolonne or the selected grid rows, each checked against existing project
        ' references before a position is created. For vehicles and machines the selected rows of
        ' the active tab are added. The target project is then written once and the view
        ' refreshed.
        Dim objMainWindow As Main = CType(System.Windows.Application.Current.MainWindow, Main)
        Dim strPrjNr As String = Nothing
        Dim bolReparatur As Boolean = False
        ' Collects "Nummer;BZPGUID" strings for each person who replaced a placeholder; they are
        ' handed to ReorgMitarbeiterNummern after the loop.
        Dim lstBZPGUID As New List(Of String)

        Try

            If TypeOf pSource Is DataObjectMitarbeiter Then

                'Mitarbeiter auf Projektposition setzen
                Dim objMitarbeiter As DataObjectMitarbeiter = CType(pSource, DataObjectMitarbeiter)

                'Projektdaten holen
                strPrjNr = objMitarbeiter.Projektzuordnung
                bolReparatur = objMitarbeiter.ProjektzuordnungReparatur

                ' intKolonneIndex stays 0 when nothing is selected in radcboKolonne; it is only
                ' used in the all-rows mode below.
                Dim intKolonneIndex As Integer = 0
                If IsNothing(objMainWindow.radcboKolonne.SelectedItem) = False Then
                    intKolonneIndex = CType(objMainWindow.radcboKolonne.SelectedItem, DataObjectKolonne).KO_Index
                End If

                'In der (Tages-)Planung nach Kolonnen bzw. Abteilung gefiltert wird, dann jeweils von allen gefilterten Mitarbeitern
                'nicht nur vom letzten gefilterten Zeilenselektierten?
                Dim bolAllRowsZugriff As Boolean = CBool(IIf(objMainWindow.radcboModus.SelectedItem Is objMainWindow.radcboitmModusMitarbeiter,
                                                             False, True))

                ' bolAllRowsZugriff is False only when the mode combo shows the Mitarbeiter item.
                ' In any other mode every person in AppSettings.Mitarbeiter whose KO_Indices
                ' contain the selected Kolonne is taken, ignoring the grid selection. Example:
                ' with Kolonne 3 selected, a person with KO_Indices {1, 3} is taken and one with
                ' {2} is not.
                Dim lstMitarbeiter As New List(Of String)
                If bolAllRowsZugriff Then
                    'alle nach Kolonne und wenn möglich nach Abteilung gefilterten Zeilen verwenden
                    For Each objItem In AppSettings.Mitarbeiter
                        If objItem.KO_Indices.IndexOf(intKolonneIndex) >= 0 Then lstMitarbeiter.Add(objItem.Nummer)
                    Next
                Else
                    'ItemsSource verwenden
                    Dim lstGridMitarbeiter As ObservableCollection(Of Object) = objMainWindow.radgrdMitarbeiter.SelectedItems
                    ' In Mitarbeiter mode the selected grid rows replace the dragged person, and
                    ' the selection is cleared once read; only with an empty selection is the
                    ' dragged person used alone.
                    If lstGridMitarbeiter.Count > 0 Then
                        For Each objItem As DataObjectMitarbeiter In lstGridMitarbeiter
                            lstMitarbeiter.Add(objItem.Nummer)
                        Next
                        objMainWindow.radgrdMitarbeiter.UnselectAll()
                    Else
                        lstMitarbeiter.Add(objMitarbeiter.Nummer)
                    End If
                End If

                ' The target project is looked up once; every person in the loop is added to this
                ' same object.
                Dim objPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(f) f.PrjNr = strPrjNr And f.Reparatur = bolReparatur)
                Dim intCount As Integer = 0
                For Each strMitarbeiter In lstMitarbeiter
                    ' A number that is not in AppSettings.Mitarbeiter is skipped without a
                    ' message.
                    Dim objMitarbeiterSingle As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(f) f.Nummer = strMitarbeiter)

                    ' Looked up afresh for each staff member, because the placeholder is removed
                    ' in the pass in which a staff member is assigned. From then on, later staff in
                    ' the same drop find none and take their BZP GUID from other positions.
                    Dim objPrjPos As DataObjectProjektPosition = objPrj.ItemsSource.Find(Function(f) f.Nummer = "9999")

                    If IsNothing(objMitarbeiterSingle) = False Then
                        ' GetProjektBezug returns the person's existing project references,
                        ' compared below against a one-letter prefix followed by the project
                        ' number. With no references the person is assigned without a prompt.
                        Dim BezugListe As List(Of String) = AppSettings.GetProjektBezug(0, strMitarbeiter)
                        Dim bolZuordnen As Boolean = False
                        If BezugListe.Count > 0 Then

                            'einzufügender Datensatz bereits vorhanden, Warnung! Projektname oder Projektnummer aus Zuordnung uebernehmen
                            Dim strVergleich As String = CStr(IIf(objMitarbeiter.ProjektzuordnungReparatur, "R", "P") + objMitarbeiter.Projektzuordnung)
                            ' The key is R for a repair project or P otherwise, followed by the
                            ' number; e.g. repair project 4711 gives "R4711". A match means the
                            ' person is already in this project: allowed again only in the
                            ' standard project, where each entry has its own GUID and slot, and
                            ' refused with a message for a real project.
                            If BezugListe.IndexOf(strVergleich) >= 0 Then
                                'gleiches Projekt
                                Dim strProjektZiel As String = IIf(objPrj.PrjNr = "99999999", "Standardprojekt", objPrj.PrjNr)
                                If objPrj.PrjNr = "99999999" Then
                                    'Standardprojekt: einfügen, da GUID
                                    bolZuordnen = True
                                Else
                                    MessageBox.Show(objMitarbeiterSingle.Name1 & " wurde bereits dem Projekt: " & strProjektZiel &
                                                    " zugeordnet.", "Prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                End If
                            Else
                                ' For references to other projects the list shown drops the first
                                ' character of each entry and shows "Standardprojekt" for entries
                                ' containing 99999999; the user decides with Yes or No whether to
                                ' add one more assignment.
                                Dim strExistProjekte As String = vbNewLine
                                For Each strBez In BezugListe
                                    'Warnung ausgeben - mehrfacheinfügung
                                    If strBez.Contains("99999999") Then
                                        strExistProjekte = strExistProjekte & "Standardprojekt" & vbNewLine
                                    Else
                                        strExistProjekte = strExistProjekte & strBez.Substring(1) & vbNewLine
                                    End If
                                Next

                                Dim strMsg As String = objMitarbeiterSingle.Name1 & " wurde bereits folgendem/n Projekt/en zugeordnet:" &
                                    strExistProjekte & "Wollen Sie eine weitere Zuordnung"

                                If objPrj.PrjNr = "99999999" Then
                                    strMsg = strMsg & " in den Standardprojekten vornehmen?"
                                Else
                                    strMsg = strMsg & " in Projekt: " & objPrj.PrjNr & " vornehmen?"
                                End If

                                If MessageBox.Show(strMsg, "Prüfe Mitarbeiterzuordnung...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                    bolZuordnen = True
                                End If
                            End If
                        Else
                            bolZuordnen = True
                        End If

                        If bolZuordnen Then

                            'neuen Mitarbeiter verbuchen
                            'Neue GUID erstellen und in die Listebox einfügen
                            Dim guidPosition As System.Guid = System.Guid.NewGuid
                            ' Each new staff position gets its own GUID; the variable is reused
                            ' later for the GUIDs of vehicle and machine positions created for
                            ' this person.
                            Dim strGUID As String = guidPosition.ToString

                            'BZPGUID checken
                            Dim strBZP_GUID As String = ""
                            ' The BZP GUID is taken from the placeholder if there is one,
                            ' otherwise from the first position in the project with a non-empty
                            ' BZPGUID, otherwise it stays empty. Only the placeholder case is
                            ' recorded in lstBZPGUID.
                            If IsNothing(objPrjPos) = False Then
                                strBZP_GUID = objPrjPos.BZPGUID
                                lstBZPGUID.Add(strMitarbeiter & ";" & strBZP_GUID)
                            Else
                                'Projektposition noch nicht vorhanden
                                Dim objPrjPosBZP As DataObjectProjektPosition = objPrj.ItemsSource.Find(Function(fc) fc.BZPGUID <> String.Empty)
                                If IsNothing(objPrjPosBZP) = False Then
                                    strBZP_GUID = objPrjPosBZP.BZPGUID
                                End If
                            End If

                            'OptionLohnarten auf Projekt kalkulieren
                            Dim lstLohnarten As List(Of DataObjectLohnart)
                            ' The wage-type template depends on the target:
                            ' GetNewLohnartenInstance(True, True) for the standard project,
                            ' otherwise (False) when EvdaVelInterface.Instance.ZeitAppRegistriert
                            ' is set and (True) when it is not.
                            If objMitarbeiter.Projektzuordnung = "99999999" Then
                                'Standardprojekt
                                lstLohnarten = DataObjectLohnart.GetNewLohnartenInstance(True, True)
                            Else
                                If EvdaVelInterface.Instance.ZeitAppRegistriert Then
                                    lstLohnarten = DataObjectLohnart.GetNewLohnartenInstance(False)
                                Else
                                    lstLohnarten = DataObjectLohnart.GetNewLohnartenInstance(True)
                                End If

                            End If

                            'übernehme bereits gebuchte Lohnwerte
                            If strPrjNr <> "99999999" Then 'hole Werte nur wenn nicht Standardprojekt
                                ' For real projects the hours already booked for this person,
                                ' project and SelectedDate are copied into the new wage-type list.
                                ' Each row has ten slot pairs Stunden_n and LohnartRecNr_n;
                                ' positive hours are added to the wage type with that RecordNr.
                                ' Example: Stunden_3 = 2.5 with LohnartRecNr_3 = 17 adds 2.5 to
                                ' the entry with RecordNr 17; slots whose wage type is not in the
                                ' list are dropped.
                                Dim objChargingDs As DataSet = PlanData.ProjektData.GetDataMitarbeiterNachkalkulation(strPrjNr, bolReparatur,
                                                                                                                    AppSettings.SelectedDate, CInt(objMitarbeiterSingle.RecordNr))
                                If objChargingDs.Tables(0).Rows.Count > 0 Then
                                    For Each TableRow As DataRow In objChargingDs.Tables(0).Rows
                                        Dim strPrjNum As String = DataAccess.CStr(TableRow("PrjNr"))
                                        For intIndex As Integer = 1 To 10
                                            Dim sngStunden As Single = CSng(DataAccess.CDbl(TableRow("Stunden_" & intIndex.ToString)))
                                            If sngStunden > 0 Then
                                                'Stunden auf objLohnart aufaddieren
                                                Dim lngLohnart As Integer = DataAccess.CInt(TableRow("LohnartRecNr_" & intIndex.ToString))
                                                Dim objLA As DataObjectLohnart = lstLohnarten.Find(Function(f) f.RecordNr = lngLohnart)
                                                If IsNothing(objLA) = False Then
                                                    objLA.Stunden += sngStunden
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If

                            ' Unlike ProjektAddNew, this total sums every wage-type entry, not
                            ' only the positive ones.
                            Dim sngStunden_2 As Single = 0
                            'Gesamtstunden ermitteln
                            For Each objLohnart In lstLohnarten
                                sngStunden_2 += objLohnart.Stunden
                            Next

                            'Zugriff auf Projektposition testen "nur" Bauzeigter, Bau und Projektposition Bauleiter vorhanden, Image holen, kein Zugriff -> kein Bauleiter
                            Dim bolBL As Boolean = CType(If(objMitarbeiterSingle.Status = 2, True, False), Boolean)

                            'Bauleiter oder Teamleader noch nicht zugeordnet testen
                            If bolBL Then
                                'BL und TL nicht als doppelter Eintrag erlauben
                                If IsNothing(objPrj.ItemsSource.Find(Function(fc) fc.BL = True)) = False Then
                                    'Bauleiter nicht mehrfach zuordnen. Warnung!
                                    bolBL = False
                                End If
                            End If

                            ' A person with Status 2 becomes site manager (BL) unless the project
                            ' already has a BL position, so this path adds no second BL; the image
                            ' follows that decision.
                            Dim strImage As String = String.Empty
                            If bolBL Then
                                strImage = "/WinPlaner;component/Graphics/bauleiter_16.png"
                            Else
                                strImage = "/WinPlaner;component/Graphics/worker_16.png"
                            End If

                            ' The slot starts at 1000, the one used for staff in the standard
                            ' project; a label is only looked up when the target is the standard
                            ' project.
                            Dim StdPrjBezeichnung As String = String.Empty
                            Dim StdPrjIndex As Integer = 1000
                            Dim StdPrjZusatz As String = String.Empty

                            If objMitarbeiter.Projektzuordnung = "99999999" Then
                                StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, "", StdPrjZusatz)
                            End If

                            'neuen Projektmitarbeiter anlegen oder gefundenen aktuellen updaten
                            'nur einen Projektleiter zulassen!
                            Dim StandardProjektThisTypeList As New List(Of String)
                            ' Declared as String and holding the text of 1000; it is converted
                            ' back to Integer when the new position is built.
                            Dim ThisProjektStandardSelectedIndex As String = 1000
                            ' In the standard project one person may hold several entries, each in
                            ' its own slot. The LA_Nummer values of the slots the person already
                            ' holds are collected; if slot 1000 is taken, the first
                            ' ProjektListStandard entry not marked GültigFahrzeugGerät, not held
                            ' by the person and with an unused or empty LA_Nummer is chosen.
                            ' Example: a person in slot 1000 with LA_Nummer A gets the next staff
                            ' slot whose LA_Nummer is not A. If none qualifies, the new entry
                            ' again uses 1000.
                            If objMitarbeiter.Projektzuordnung = "99999999" Then
                                'Standardprojekte als Vorbelegung nur einmalig eintragen
                                Dim lstProjPos As List(Of DataObjectProjektPosition) = objPrj.ItemsSource.FindAll(Function(fc) fc.Nummer = strMitarbeiter)
                                For Each objPrjPosStd In lstProjPos
                                    Dim intPosStdPrjIndex As Integer = objPrjPosStd.StdPrjIndex
                                    Dim objPrjStd = AppSettings.ProjektListStandard.Find(Function(f) f.StdPrjIndex = intPosStdPrjIndex)
                                    If IsNothing(objPrjStd) = False AndAlso
                                       String.IsNullOrEmpty(objPrjStd.LA_Nummer) = False Then
                                        StandardProjektThisTypeList.Add(objPrjStd.LA_Nummer)
                                    End If
                                Next
                                'Standardprojekt bereits vergeben: nächstes freies Standardprojekt verwenden
                                If IsNothing(lstProjPos.Find(Function(fc) fc.StdPrjIndex = StdPrjIndex)) = False Then
                                    For Each objStdPrj In AppSettings.ProjektListStandard
                                        If objStdPrj.GültigFahrzeugGerät = False Then
                                            Dim intFreeStdPrjIndex As Integer = objStdPrj.StdPrjIndex
                                            If IsNothing(lstProjPos.Find(Function(fc) fc.StdPrjIndex = intFreeStdPrjIndex)) AndAlso
                                               (StandardProjektThisTypeList.IndexOf(objStdPrj.LA_Nummer) < 0 Or String.IsNullOrEmpty(objStdPrj.LA_Nummer)) Then
                                                StdPrjIndex = intFreeStdPrjIndex
                                                ThisProjektStandardSelectedIndex = intFreeStdPrjIndex.ToString
                                                StdPrjBezeichnung = objStdPrj.Bezeichnung
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            'neue Projektposition MA
                            objPrj.ItemsSource.Add(New DataObjectProjektPosition With
                                                  {.BL = bolBL, .BZPGUID = strBZP_GUID, .ColBez1 = My.Settings.ProjektColHeader1, .ColBez2 = My.Settings.ProjektColHeader2,
                                                   .FM_Index = 0, .GUID = strGUID, .IsBLTLVisible = IIf(objMitarbeiter.Projektzuordnung = "99999999",
                                                                                                         False, True),
                                                   .Name = objMitarbeiterSingle.Name1, .NM = True, .Nummer = strMitarbeiter, .PrjNr = objMitarbeiter.Projektzuordnung,
                                                   .Stunden = sngStunden_2, .StdLohnart = lstLohnarten, .TL = False, .Typ = objMitarbeiter.Typ, .VM = True,
                                                   .StdPrjIndex = CType(IIf(objMitarbeiter.Projektzuordnung = "99999999", ThisProjektStandardSelectedIndex, Nothing), Integer),
                                                   .StdPrjBezeichnung = StdPrjBezeichnung, .ProjekteStandard = AppSettings.ProjektListStandard,
                                                    .ProjektStandardSelectedIndex = CType(IIf(objMitarbeiter.Projektzuordnung = "99999999",
                                                                                              DataObjectProjektStandard.GetSelectedIndexProjektStandard(StdPrjIndex),
                                                                                              Nothing), Integer),
                                                  .Image = strImage})

                            'für Projektpositionen in einem echten Projekt wird die Verfügbarkeit auf Fahrzeug/Fahrer geprüft!
                            'Bei Einfügung in das Standardprojekt wird für die Ressourcenprüfung auf das erste Fahrzeug/Maschine in der Verfügbarkeitsliste nachgeprüft und dann gebucht
                            If objMitarbeiter.Projektzuordnung <> "99999999" Then
                                If IsNothing(objMitarbeiterSingle) = False Then
                                    'verfügbare Fahrzeuge des Mitarbeiters
                                    Dim AuthorizedList As New List(Of DataObjectFahrzeugMaschine)
                                    ' For a real project, every vehicle and machine whose
                                    ' FahrerNummer is this person is added to the project too,
                                    ' after checking whether any project already holds a position
                                    ' with the same FM_Index.
                                    Dim AuthorizedFahrzeuge As List(Of DataObjectFahrzeugMaschine) = AppSettings.Fahrzeuge.FindAll(Function(f) f.FahrerNummer = objMitarbeiterSingle.Nummer)
                                    Dim AuthorizedMaschinen As List(Of DataObjectFahrzeugMaschine) = AppSettings.Maschinen.FindAll(Function(f) f.FahrerNummer = objMitarbeiterSingle.Nummer)
                                    'nur als Fahrer verfügbare Fahrzeuge/Maschinen behalten
                                    AuthorizedList.AddRange(AuthorizedFahrzeuge)
                                    AuthorizedList.AddRange(AuthorizedMaschinen)

                                    For Each objItem In AuthorizedList
                                        'Testen ob Fahrer Mitarbeiter Fahrzeug/Maschine bereits einem Projekt zugeordnet wurde.
                                        Dim bolThisFahrzeugMaschineForMitarbeiterAlreadyExists = False
                                        ' A holding project with the target's number skips the
                                        ' resource without asking; OrElse keeps the question from
                                        ' appearing in that case. For another project the user is
                                        ' asked: Yes clears the flag so the resource is added
                                        ' again, any other answer skips it. Only the first holding
                                        ' project found decides.
                                        For Each objPrjFzg As DataObjectProjekt In AppSettings.Projekte
                                            If IsNothing(objPrjFzg.ItemsSource.Find(Function(f) f.FM_Index = objItem.FM_Index)) = False Then
                                                bolThisFahrzeugMaschineForMitarbeiterAlreadyExists = True
                                                'gleiches Projekt zugeordnet?
                                                If objPrjFzg.PrjNr = objMitarbeiter.Projektzuordnung OrElse
                                                    MessageBox.Show(objMitarbeiterSingle.Name1 & " wurde Fahrzeug/Gerät: " & objItem.Bezeichnung &
                                                        " zugeordnet." & vbNewLine &
                                                        "Dies ist bereits dem Projekt: " & objPrjFzg.PrjNr & " zugeteilt." & vbNewLine &
                                                        "Wollen Sie das Fahrzeug/Gerät erneut dem Projekt: " & objMitarbeiter.Projektzuordnung & " zuordnen?",
                                                        "prüfe Projektzuzordnung...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                                                    Exit For
                                                End If
                                                'anderes Projekt und ja
                                                bolThisFahrzeugMaschineForMitarbeiterAlreadyExists = False
                                                Exit For
                                            End If
                                        Next
                                        If bolThisFahrzeugMaschineForMitarbeiterAlreadyExists = False Then
                                            'neue Maschine in Projektposition einfügen
                                            'neue Projektposition GUID Fahrzeug/Maschine
                                            Dim guidFzgMasch As System.Guid = System.Guid.NewGuid
                                            strGUID = guidFzgMasch.ToString

                                            ' Typ 1 takes the truck image and Typ 2 the excavator
                                            ' image for the resource position.
                                            If objItem.Typ = 1 Then
                                                strImage = "/WinPlaner;component/Graphics/truck_16.png"
                                            ElseIf objItem.Typ = 2 Then
                                                strImage = "/WinPlaner;component/Graphics/excavator_16.png"
                                            End If
                                            ' Resource positions get an empty Nummer and BZPGUID,
                                            ' IsBLTLVisible False and zero hours; StdLohnart is
                                            ' not set for them.
                                            objPrj.ItemsSource.Add(New DataObjectProjektPosition With
                                                 {.BL = False, .BZPGUID = "", .ColBez1 = My.Settings.ProjektColHeader1, .ColBez2 = My.Settings.ProjektColHeader2, .FM_Index = objItem.FM_Index, .GUID = strGUID,
                                                  .Image = strImage, .IsBLTLVisible = False, .Name = objItem.Bezeichnung, .NM = True, .Nummer = "", .PrjNr = objMitarbeiter.Projektzuordnung,
                                                  .Stunden = 0, .TL = False, .Typ = objItem.Typ, .VM = True})
                                        End If
                                    Next
                                End If
                            End If

                            intCount += 1

                            'Wenn Vorplanung vorhanden -> löschen
                            If IsNothing(objPrjPos) = False Then
                                ' The placeholder is removed only once a person has actually been
                                ' assigned; a declined or refused person leaves it for the next
                                ' one in the loop.
                                objPrj.ItemsSource.Remove(objPrjPos)
                            End If
                        End If
                    End If

                Next
                ' ReorgMitarbeiterNummern runs once after the loop, and only when at least one
                ' placeholder was replaced.
                If lstBZPGUID.Count > 0 Then
                    'Reorg bei rekursiver GUID Finff
                    'Es wurde ein Mitarbeiter von einem Abteilungsbaum in einen anderen Abteilungsbaum verschoben aus!
                    PlanData.ProjektData.ReorgMitarbeiterNummern(lstBZPGUID)
                End If

            ElseIf TypeOf pSource Is DataObjectFahrzeugMaschine Then

                Dim objFahrzeugMaschine As DataObjectFahrzeugMaschine = CType(pSource, DataObjectFahrzeugMaschine)

                'Daten einmal ermitteln, dann im Loop verwenden
                Dim lstPlantafel As New List(Of String)
                Dim bolFzg As Boolean
                Dim objMasList As ObservableCollection(Of Object)

                ' The grid supplying the resources depends on the selected tab; with neither tab
                ' selected objMasList stays Nothing and the method ends at the next line without
                ' writing or refreshing.
                If objMainWindow.radtabitmFahrzeuge.IsSelected = True Then
                    bolFzg = True
                    objMasList = objMainWindow.radgrdFahrzeuge.SelectedItems
                ElseIf objMainWindow.radtabitmMaschinen.IsSelected = True Then
                    bolFzg = False
                    objMasList = objMainWindow.radgrdMaschinen.SelectedItems
                End If

                If IsNothing(objMasList) Then Exit Sub

                ' Only the selected rows of that grid are added, identified by Bezeichnung; the
                ' dragged object supplies the target project and the Typ, so an empty selection
                ' adds nothing. The selection is cleared once it has been read.
                For Each objItem As DataObjectFahrzeugMaschine In objMasList
                    lstPlantafel.Add(objItem.Bezeichnung)
                Next
                If bolFzg = True Then
                    objMainWindow.radgrdFahrzeuge.UnselectAll()
                Else
                    objMainWindow.radgrdMaschinen.UnselectAll()
                End If

                'Projektdaten holen
                strPrjNr = objFahrzeugMaschine.Projektzuordnung
                bolReparatur = objFahrzeugMaschine.ProjektzuordnungReparatur

                Dim strImage_2 As String = String.Empty

                For Each strPlantafel In lstPlantafel

                    Dim bolCheckMehrfachVorhanden As Boolean = False

                    Dim strExistProjekte_2 As String = String.Empty
                    Dim lngFM_Index As Long = 0
                    Dim StdBezeichnung As String = ""
                    ' FM_Index and name are taken from the first vehicle or machine with that
                    ' Bezeichnung.
                    If bolFzg Then
                        'Fahrzeug
                        lngFM_Index = AppSettings.Fahrzeuge.Find(Function(f) f.Bezeichnung = strPlantafel).FM_Index
                        StdBezeichnung = AppSettings.Fahrzeuge.Find(Function(f) f.Bezeichnung = strPlantafel).Bezeichnung
                        strImage_2 = "/WinPlaner;component/Graphics/truck_16.png"
                    Else
                        'Maschine
                        lngFM_Index = AppSettings.Maschinen.Find(Function(f) f.Bezeichnung = strPlantafel).FM_Index
                        StdBezeichnung = AppSettings.Maschinen.Find(Function(f) f.Bezeichnung = strPlantafel).Bezeichnung
                        strImage_2 = "/WinPlaner;component/Graphics/excavator_16.png"
                    End If

                    ' Every project is scanned; the inner Exit For only leaves the current
                    ' project's positions. A match in the target project (same number and repair
                    ' flag) marks a duplicate, a match elsewhere appends "PrjBezeichnung (PrjNr)"
                    ' to the list of other projects. Vehicle and machine positions are compared by
                    ' name, not by FM_Index.
                    For Each objprjFzg As DataObjectProjekt In AppSettings.Projekte
                        For Each objItem In objprjFzg.ItemsSource
                            'ist das Fahrzeug schon in einem anderen echten Projekt aufgeführt
                            If objItem.Typ = Settings.PositionTyp.Fahrzeug Or objItem.Typ = Settings.PositionTyp.Maschine Then
                                If objItem.Name = strPlantafel Then
                                    If objprjFzg.PrjNr = objFahrzeugMaschine.Projektzuordnung And objprjFzg.Reparatur = objFahrzeugMaschine.ProjektzuordnungReparatur Then
                                        bolCheckMehrfachVorhanden = True
                                        Exit For
                                    Else
                                        strExistProjekte_2 &= objprjFzg.PrjBezeichnung & " (" & objprjFzg.PrjNr & ")" & vbNewLine
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' A duplicate in the target refuses this resource after a notice. Otherwise,
                    ' when other projects already hold it, the user must confirm with Yes; with no
                    ' other use it is added without a prompt.
                    Dim botMultiprojektzuordnung As Boolean = True
                    If bolCheckMehrfachVorhanden = True Then
                        MessageBox.Show(objFahrzeugMaschine.Bezeichnung & " wurde bereits dem Projekt: " & objFahrzeugMaschine.Projektzuordnung & " zugeordnet.",
                                        "Mehrfachzuordnung...", MessageBoxButton.OK)
                        botMultiprojektzuordnung = False
                    End If

                    If String.IsNullOrEmpty(strExistProjekte_2) = False And botMultiprojektzuordnung = True Then
                        If MessageBox.Show(objFahrzeugMaschine.Bezeichnung & " wurde bereits in folgenden Projekt(en) zugeordnet: " & vbNewLine & strExistProjekte_2 & vbNewLine &
                                           "erneut übernehmen?", "Mehrfachzuordnung...", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then
                            botMultiprojektzuordnung = False
                        End If
                    End If

                    If botMultiprojektzuordnung Then
                        ' For the standard project the label comes from the ProjektListStandard
                        ' entry with StdPrjIndex 1004, the slot used for vehicles and machines.
                        Dim StdBezeichnung_2 As String = String.Empty
                        'wenn Standard Projekt dann Bezeichnung im Stdprojekt suchen
                        If objFahrzeugMaschine.Projektzuordnung = "99999999" Then
                            'Standard Bezeichnung für Fahrzeug/Maschinen im STANDARDPROJEKT eintragen
                            StdBezeichnung_2 = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = 1004).Bezeichnung
                        End If
                        ' The new resource position hides the standard-project, edit, BL and TL
                        ' controls; for a real project its StdPrjIndex and
                        ' ProjektStandardSelectedIndex become 0 through CType(Nothing, Integer).
                        Dim objPrj2 As DataObjectProjekt = AppSettings.Projekte.Find(Function(f) f.PrjNr = objFahrzeugMaschine.Projektzuordnung And
                                                                                                  f.Reparatur = objFahrzeugMaschine.ProjektzuordnungReparatur)
                        objPrj2.ItemsSource.Add(
                                                  New DataObjectProjektPosition With {.BL = False, .BZPGUID = "", .FM_Index = lngFM_Index, .GUID = System.Guid.NewGuid.ToString,
                                                  .Image = strImage_2, .IsBLTLVisible = False,
                                                  .StdProjektVisibility = Visibility.Collapsed, .StdEditDisplayVisibility = Visibility.Collapsed,
                                                  .Name = StdBezeichnung, .Nummer = "", .NM = True, .PrjNr = objFahrzeugMaschine.Projektzuordnung,
                                                  .TL = False, .Typ = objFahrzeugMaschine.Typ, .VM = True, .Stunden = 0,
                                                  .StdPrjIndex = CType(IIf(objFahrzeugMaschine.Projektzuordnung = "99999999", 1004, Nothing), Integer),
                                                  .StdPrjBezeichnung = StdBezeichnung_2,
                                                  .ProjekteStandard = AppSettings.ProjektListStandard,
                                                  .ProjektStandardSelectedIndex = CType(IIf(objFahrzeugMaschine.Projektzuordnung = "99999999",
                                                                                        DataObjectProjektStandard.GetSelectedIndexProjektStandard(1004), Nothing), Integer),
                                                  .BLVisibility = Visibility.Collapsed, .TLVisibility = Visibility.Collapsed})

                        ' In a real project the driver is looked up in AppSettings.Fahrzeuge by
                        ' the resource's name. The driver is added as a staff position only if not
                        ' already in this project and without references to any project; a driver
                        ' already referenced elsewhere is reported with the first reference minus
                        ' its prefix letter.
                        If objFahrzeugMaschine.Projektzuordnung <> "99999999" Then
                            'Fahrer als TL in Bau aufnehmen, falls nicht vorhanden BL/TL
                            Dim objFzgFahrer As DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(f) f.Bezeichnung = StdBezeichnung)
                            If IsNothing(objFzgFahrer) = False Then
                                If String.IsNullOrEmpty(objFzgFahrer.FahrerNummer) = False Then
                                    If IsNothing(objPrj2.ItemsSource.Find(Function(fc) fc.Nummer = objFzgFahrer.FahrerNummer)) Then
                                        'nur einfügen wenn kein anderer Projektfahrer (Bugfix 25.7.15 Sep2521)
                                        Dim lstBez = AppSettings.GetProjektBezug(0, objFzgFahrer.FahrerNummer)
                                        Dim objMaFahrer As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(fc) fc.Nummer = objFzgFahrer.FahrerNummer)

                                        If lstBez.Count = 0 Then
                                            If IsNothing(objMaFahrer) = False Then
                                                objPrj2.ItemsSource.Add(New DataObjectProjektPosition With {.BL = False, .BZPGUID = "", .ColBez1 = My.Settings.ProjektColHeader1,
                                                                                                            .ColBez2 = My.Settings.ProjektColHeader2,
                                                                                                            .FM_Index = 0, .GUID = System.Guid.NewGuid.ToString,
                                                                                                            .Image = "", .IsBLTLVisible = True,
                                                                                                            .StdProjektVisibility = Visibility.Visible, .StdEditDisplayVisibility = Visibility.Visible,
                                                                                                            .BLVisibility = Visibility.Visible, .TLVisibility = Visibility.Visible,
                                                                                                            .Name = objMaFahrer.Name1,
                                                                                                            .NM = True, .Nummer = objMaFahrer.Nummer, .PrjNr = objFahrzeugMaschine.Projektzuordnung,
                                                                                                            .Stunden = 0, .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(True),
                                                                                                            .TL = False, .Typ = Settings.PositionTyp.Mitarbeiter, .VM = True})
                                            End If
                                        Else
                                            MessageBox.Show("dem Fahrzeug: " & objFzgFahrer.Bezeichnung & " wurde in den Stammdaten der Mitarbeiter: " & If(IsNothing(objMaFahrer), objFzgFahrer.FahrerNummer, objMaFahrer.Name1) &
                                                            " zugeteilt." & vbNewLine &
                                                            "Der Mitarbeiter wurde nicht in das Projekt übernommen da dieser bereits dem Projekt: " & lstBez(0).Substring(1) &
                                                            " zugeordnet wurde.", "Prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                        End If
                                    End If
                                End If
                                'TL in Projekt vorhanden?
                                Dim objFzgTL = objPrj2.ItemsSource.Find(Function(fc) fc.Typ = Settings.PositionTyp.Mitarbeiter)
                                ' If the project still has no staff position, a Vorplanung
                                ' placeholder with Nummer 9999 is added, matching the rule kept by
                                ' ProjektPositionMove and ProjektPositionDelete that a project
                                ' holding resources keeps a staff position. This only happens when
                                ' the resource was found in AppSettings.Fahrzeuge.
                                If IsNothing(objFzgTL) Then
                                    objPrj2.ItemsSource.Add(New DataObjectProjektPosition With {.BL = False, .BZPGUID = "", .ColBez1 = My.Settings.ProjektColHeader1,
                                                                                                .ColBez2 = My.Settings.ProjektColHeader2, .FM_Index = 0, .GUID = System.Guid.NewGuid.ToString,
                                                                                                .Image = "", .IsBLTLVisible = True,
                                                                                                .Name = "Vorplanung", .NM = True, .Nummer = "9999", .PrjNr = objFahrzeugMaschine.Projektzuordnung,
                                                                                                .Stunden = 0, .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(True),
                                                                                                .TL = False, .Typ = Settings.PositionTyp.Mitarbeiter,
                                                                                                .VM = True})
                                End If
                            End If
                        End If

                    End If

                Next

            End If

            'Data in Datenbank schreiben
            PlanData.ProjektData.SetDataProjekt(strPrjNr, bolReparatur, AppSettings.SelectedDate, Nothing, Nothing, True)

            'Data in view anzeigen
            If TypeOf pobjControl Is Main Then
                ' The write just above and this refresh run once per drop, for the dragged item's
                ' project, after every person or resource has been handled; the write also runs
                ' when every candidate was refused.
                pobjControl.SetProjektDataIntoView(strPrjNr, bolReparatur)
                pobjControl.BorderlineProjekt(strPrjNr, bolReparatur)
            ElseIf TypeOf pobjControl Is ProjektAnsicht Then
                pobjControl.SetProjektDataIntoView(strPrjNr, bolReparatur)
                pobjControl.BorderlineProjekt(strPrjNr, bolReparatur)
            End If

        Catch ex As Exception
            ' An exception raised before the write leaves the positions already added to the
            ' project in memory, and the write and refresh are skipped.
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Public Shared Sub ProjektPositionDelete(ByVal pobjControl As Object, ByVal pGUID As Object, e As EventArgs)

        ' Removes the position whose GUID equals pGUID from the first project holding it, unless
        ' it is the last staff position of a project that still holds vehicles or machines; that
        ' position is turned into the Vorplanung placeholder instead. The project is refreshed and
        ' written in both cases. A pGUID that is not a String, or is not found, changes nothing.
        Try

            If TypeOf pGUID Is String Then
                For Each objPrj In AppSettings.Projekte
                    For Each objItem In objPrj.ItemsSource
                        If objItem.GUID = DirectCast(pGUID, String) Then
                            'Projekt besteht noch aus mehr Items als dem Löschpositionen? -> dann löschen
                            'wenn letzter BL/TL werden die Lohnarten zurückgesetzt und die Position als Vorplanung erhalten
                            'Löschung für folgende Auswertungen ausstauschen: TR504, TR003, TR503
                            Dim bolLoeschung As Boolean = True
                            ' Vehicles, machines and staff in projects with several staff are
                            ' deleted directly. Example: one staff plus one truck keeps the staff
                            ' row as placeholder; one staff and nothing else lets it go, leaving
                            ' an empty project.
                            If objItem.Typ = Settings.PositionTyp.Mitarbeiter Then
                                'Mitarbeiter: Bauleiter oder Teamleader ist letzter Mitarbeiter!
                                Dim lstMitarbeiter As List(Of DataObjectProjektPosition) = objPrj.ItemsSource.FindAll(Function(fc) fc.Typ = Settings.PositionTyp.Mitarbeiter)
                                Dim lstProjektPosition = objPrj.ItemsSource.FindAll(Function(fc) fc.Typ = Settings.PositionTyp.Fahrzeug Or fc.Typ = Settings.PositionTyp.Maschine)
                                If lstMitarbeiter.Count = 1 And lstProjektPosition.Count > 0 Then
                                    'Lohnarten zurücksetzen und Vorplanung
                                    If lstMitarbeiter(0).Nummer <> "9999" Then
                                        With lstMitarbeiter(0)
                                            .BL = False
                                            .TL = False
                                            .Name = "Vorplanung"
                                            .NM = True
                                            .VM = True
                                            .Nummer = "9999"
                                            .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(True)
                                            .Stunden = 0
                                        End With
                                    End If
                                    MessageBox.Show("Für die Bauphase (im Bauzeitenplaner) ist es erforderlich, dass min. ein Mitarbeiter zugeordnet wird.",
                                                    "prüfe Mitarbeiterbesetzung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    bolLoeschung = False

                                ElseIf lstMitarbeiter.Count = 1 And lstProjektPosition.Count = 0 Then
                                    'Vorplanung - löschen erlauben
                                End If
                            End If

                            If bolLoeschung = True Then
                                objPrj.ItemsSource.Remove(objItem)
                            End If

                            'Data in view anzeigen
                            If TypeOf pobjControl Is Main Then
                                pobjControl.SetProjektDataIntoView(objPrj.PrjNr, objPrj.Reparatur)
                            ElseIf TypeOf pobjControl Is ProjektAnsicht Then
                                pobjControl.SetProjektDataIntoView(objPrj.PrjNr, objPrj.Reparatur)
                            End If
                            'Projekt in Datenbank schreiben
                            PlanData.ProjektData.SetDataProjekt(objPrj.PrjNr, objPrj.Reparatur, AppSettings.SelectedDate, objItem.GUID, objItem.BZPGUID)

                            ' The write passes the position's GUID and BZPGUID even when it was
                            ' only turned into a placeholder. Exit Sub leaves both loops right
                            ' after the first match, which is also needed because ItemsSource may
                            ' just have been changed inside its For Each.
                            Exit Sub
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Projekt auswählen und in den sichtbaren Bereich scrollen
    ''' </summary>
    ''' <param name="pstrPrjNr"></param>
    ''' <param name="pbolReparatur"></param>
    ''' <remarks></remarks>
    Public Shared Sub SelectProjektAndScrollIntoView(ByVal pstrPrjNr As String, pbolReparatur As Boolean)

        Dim objMainWindow As Main = CType(System.Windows.Application.Current.MainWindow, Main)

        Try

            ' The grid's ItemsSource is cast to List(Of DataObjectProjekt); a grid bound to
            ' another collection type makes the cast throw and the error is shown. A number and
            ' repair flag not present in the grid select nothing and do not scroll.
            Dim objItem As DataObjectProjekt = CType(objMainWindow.radgrdProjekte.ItemsSource, List(Of DataObjectProjekt)).Find(Function(f) f.PrjNr = pstrPrjNr And
                                                                                                                                             f.Reparatur = pbolReparatur)
            If IsNothing(objItem) = False Then
                objMainWindow.radgrdProjekte.SelectedItem = objItem
                objMainWindow.radgrdProjekte.ScrollIntoView(objItem)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Bezugsprojekte für alle Mitarbeiter und Fahrzeuge/Maschinen aufbauen
    ''' wird nur für die Auswertung TR009 benötigt
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub SetPositionenProjektBezüge()

        ' Rebuilds, for every row of the staff, vehicle and machine grids, the list of project
        ' numbers it appears in, and flags each row of radgrdProjekte with InTagesplanung when
        ' that project is in AppSettings.Projekte. All values are reset first, then filled from
        ' the positions, then all four grids are rebound so the new values show.
        Dim objMainWindow As Main = CType(System.Windows.Application.Current.MainWindow, Main)

        Try

            'ProjektBezug löschen
            'Reset ProjektBezüge, InTagesplanung
            For Each objMitarbeiter As DataObjectMitarbeiter In objMainWindow.radgrdMitarbeiter.ItemsSource
                ' Projektbezüge is reset to Nothing, not to an empty list; a list is only created
                ' below for rows that get a reference, so rows without any stay Nothing.
                objMitarbeiter.Projektbezüge = Nothing
            Next
            For Each objFahrzeug As DataObjectFahrzeugMaschine In objMainWindow.radgrdFahrzeuge.ItemsSource
                objFahrzeug.Projektbezüge = Nothing
            Next
            For Each objMaschine As DataObjectFahrzeugMaschine In objMainWindow.radgrdMaschinen.ItemsSource
                objMaschine.Projektbezüge = Nothing
            Next
            For Each objProjekt As DataObjectProjekt In objMainWindow.radgrdProjekte.ItemsSource
                objProjekt.InTagesplanung = False
            Next

            For Each objProjekt As DataObjectProjekt In AppSettings.Projekte
                'InTagesplanung setzen
                For Each objPrjProjekt As DataObjectProjekt In objMainWindow.radgrdProjekte.ItemsSource
                    ' Projects match by PrjNr and Reparatur; only the first matching grid row is
                    ' flagged.
                    If objPrjProjekt.PrjNr = objProjekt.PrjNr AndAlso objPrjProjekt.Reparatur = objProjekt.Reparatur Then
                        objPrjProjekt.InTagesplanung = True
                        Exit For
                    End If
                Next

                For Each objProjektPosition In objProjekt.ItemsSource
                    ' Positions are matched to grid rows by display name: Typ 0 against Name1 of
                    ' the staff rows, Typ 1 and 2 against Bezeichnung of the vehicle or machine
                    ' rows, and only the first row with that name gets the reference. The number
                    ' is appended once per position, so a row in two positions of one project gets
                    ' it twice; the repair flag is not recorded.
                    Select Case objProjektPosition.Typ
                        Case 0
                            For Each objMitarbeiter As DataObjectMitarbeiter In objMainWindow.radgrdMitarbeiter.ItemsSource
                                If objMitarbeiter.Name1 = objProjektPosition.Name Then
                                    If IsNothing(objMitarbeiter.Projektbezüge) Then
                                        objMitarbeiter.Projektbezüge = New List(Of String)
                                    End If
                                    objMitarbeiter.Projektbezüge.Add(objProjekt.PrjNr)
                                    Exit For
                                End If
                            Next
                        Case 1
                            For Each objFahrzeug As DataObjectFahrzeugMaschine In objMainWindow.radgrdFahrzeuge.ItemsSource
                                If objFahrzeug.Bezeichnung = objProjektPosition.Name Then
                                    If IsNothing(objFahrzeug.Projektbezüge) Then
                                        objFahrzeug.Projektbezüge = New List(Of String)
                                    End If
                                    objFahrzeug.Projektbezüge.Add(objProjekt.PrjNr)
                                    Exit For
                                End If
                            Next
                        Case 2
                            For Each objMaschine As DataObjectFahrzeugMaschine In objMainWindow.radgrdMaschinen.ItemsSource
                                If objMaschine.Bezeichnung = objProjektPosition.Name Then
                                    If IsNothing(objMaschine.Projektbezüge) Then
                                        objMaschine.Projektbezüge = New List(Of String)
                                    End If
                                    objMaschine.Projektbezüge.Add(objProjekt.PrjNr)
                                    Exit For
                                End If
                            Next
                    End Select
                Next
            Next

            objMainWindow.radgrdMitarbeiter.Rebind()
            objMainWindow.radgrdFahrzeuge.Rebind()
            objMainWindow.radgrdMaschinen.Rebind()
            objMainWindow.radgrdProjekte.Rebind()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Auslastung der Mitarbeiter in % berechnen
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub BerechneAuslastung()

        ' Computes the share of active staff that hold at least one position in the day plan and
        ' shows it as a percentage in the main window's gauge, with the names of unassigned staff
        ' as tooltip.
        Try
            Dim lstAllMitarbeiter As List(Of DataObjectMitarbeiter)

            ' With no staff, or no active staff, the gauge is set to 0 and its tooltip to an empty
            ' text.
            If AppSettings.Mitarbeiter.Count > 0 Then
                'Liste der Mitarbeiter erstellen
                lstAllMitarbeiter = New List(Of DataObjectMitarbeiter)
                For Each objMA In AppSettings.Mitarbeiter
                    If objMA.Aktiv Then
                        ' Fresh objects carrying only Nummer, Name1 and an empty list are built
                        ' for the count, so the Projektbezüge of the real staff objects, as filled
                        ' by SetPositionenProjektBezüge, are not touched.
                        lstAllMitarbeiter.Add(New DataObjectMitarbeiter With {.Nummer = objMA.Nummer, .Name1 = objMA.Name1, .Projektbezüge = New List(Of String)})
                    End If
                Next

                'wenn keine Mitarbeiter Liste dann raus
                If lstAllMitarbeiter.Count = 0 Then
                    SetDataAuslastung(0, "Mitarbeiterauslastung")
                    Exit Sub
                End If

                'alle Projektbezüge sammeln
                For Each objPrj In AppSettings.Projekte
                    ' Positions are matched by Nummer, so entries whose Nummer belongs to no
                    ' active person are not counted; several positions of one person only add more
                    ' entries to that person's list.
                    For Each objPos In objPrj.ItemsSource
                        'nur Mitarbeiter kann in diesem Falle hier ausgewertet werden
                        If objPos.Typ = Settings.PositionTyp.Mitarbeiter Then
                            'in der AllMitarbeiterListe checken
                            Dim objMitarbeiter = lstAllMitarbeiter.Find(Function(f) f.Nummer = objPos.Nummer)
                            If IsNothing(objMitarbeiter) = False Then
                                objMitarbeiter.Projektbezüge.Add(objPos.PrjNr)
                            End If
                        End If
                    Next
                Next

                'auswerten der Auslastung
                Dim intObj As Integer = 0
                Dim strMessage As String = ""
                For Each objMitarbeiter As DataObjectMitarbeiter In lstAllMitarbeiter

                    ' A person counts as assigned with one or more references; every other name is
                    ' appended to the tooltip text, which gets a heading line the first time.
                    If objMitarbeiter.Projektbezüge.Count > 0 Then
                        'Prüfe ob Mitarbeiter verplant
                        intObj += 1
                    Else
                        'Keine Zuordnung. Mitarbeiter in Liste aufnehmen
                        If String.IsNullOrEmpty(strMessage) Then
                            strMessage = "keine Projektzuordnung:" & vbNewLine
                        End If

                        'Meldung für alle Mitarbeiter ohne Projekt ausgeben
                        strMessage &= objMitarbeiter.Name1 & vbNewLine
                    End If
                Next

                ' When everybody is assigned the text is replaced by a single sentence and the
                ' percentage below is 100.
                If intObj = lstAllMitarbeiter.Count Then
                    strMessage = "alle Mitarbeiter sind einem Projekt zugeordnet."
                End If

                'Projekt Auslastung ausgeben
                SetDataAuslastung(CInt((intObj * 100) / lstAllMitarbeiter.Count), "Mitarbeiterauslastung", strMessage)
            Else
                SetDataAuslastung(0, "Mitarbeiterauslastung")
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Public Shared Sub SetDataAuslastung(ByVal pintAuslastungProzent As Integer, Optional ByVal pstrChartTitle As String = "",
                                        Optional ByVal pstrToolTip As String = "")

        ' Sets the Value of radprgAuslastung to the percentage and its ToolTip to the given text,
        ' so a call with the default tooltip replaces an earlier tooltip with an empty string. The
        ' cast of the main window is outside the Try block.
        Dim objMainWindow As Main = CType(System.Windows.Application.Current.MainWindow, Main)

        Try
            'Daten eintragen in Gauge
            With objMainWindow.radprgAuslastung
                .Value = CDbl(pintAuslastungProzent)
                .ToolTip = pstrToolTip
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


#End Region


End Class
