' Customizes drag-and-drop on a Telerik schedule view of projects and handles two kinds of drop.
' When AppSettings.DropEventFromDataGrid marks a drop as coming from a data grid, the
' FahrzeugMaschine or ProjektArt held on Main is matched against the Bauphase entries of the
' target row that cover the drop date. The user resolves ambiguity or confirms conflicts, the
' change goes through BZPData, and SaveAndUpdateAfterDragDrop is raised. Any other drop moves the
' dragged appointment to the target slot and raises StartAppointmentEditingAfterDrop.
' MaschineVerplant supplies the conflict check used before a device is inserted.
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports CommonPlanBZP
Imports System.Windows
Imports System.Data
Imports System.Data.SqlClient
Imports System.Transactions
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Documents.FormatProviders.Pdf
Imports Telerik.Windows.Documents

''' <summary>
''' Replaces the schedule view's default drop handling; the dropped data itself is read from shared
''' state on Main and AppSettings rather than from the drag payload.
''' </summary>
Public Class CustomDragDropBehavior
    Inherits Telerik.Windows.Controls.ScheduleViewDragDropBehavior
    ''' <summary>
    ''' Shared, so a handler attached once receives drops from every instance; the sender passed is
    ''' the target PrjNr, not the behavior.
    ''' </summary>
    Public Shared Event SaveAndUpdateAfterDragDrop As EventHandler
    ''' <summary>
    ''' Raised after an ordinary appointment drop, with the appointment already moved to the
    ''' destination slot.
    ''' </summary>
    Public Shared Event StartAppointmentEditingAfterDrop(app As Telerik.Windows.Controls.ScheduleView.Appointment)
    Private _datStichtagUnterbrechung As DateTime
    Private Property datStichtagUnterbrechung() As DateTime
        Get
            Return _datStichtagUnterbrechung
        End Get
        Set(value As DateTime)
            _datStichtagUnterbrechung = value
        End Set
    End Property
    ''' <summary>
    ''' Shared flag set to True in Drop immediately before StartAppointmentEditingAfterDrop is
    ''' raised.
    ''' </summary>
    Public Shared Property RaiseMyEvent As Boolean

    ''' <summary>
    ''' Every drop is accepted here; the checks that can reject a drop all run inside Drop and end
    ''' it with Exit Sub.
    ''' </summary>
    Public Overrides Function CanDrop(state As Telerik.Windows.Controls.DragDropState) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' lngProjektart is 0 when nothing applies, 1 for a FahrzeugMaschine drop and 2 for a
    ''' ProjektArt drop; any exception is shown in an error dialog rather than passed on.
    ''' </summary>
    Public Overrides Sub Drop(state As Telerik.Windows.Controls.DragDropState)
        Dim lngProjektart As Integer = 0
        Dim bolProjektartAnwenden As Boolean = False

        Dim thisDragDropSlot As Telerik.Windows.Controls.ScheduleView.DragDropSlot
        Dim thisResource As Object
        Dim thisStart As DateTime

        Dim thisProjektÜbersichtResource As ProjektÜbersichtResource
        Dim thisBauphase As CommonPlanBZP.DataObjects.Bauphase
        Try

            ' The flag is cleared first so that the next drop is not also treated as a grid drop,
            ' even if this one exits early.
            If AppSettings.DropEventFromDataGrid Then
                AppSettings.DropEventFromDataGrid = False

                ' The kind of drop depends on both a dropped object being set on Main and the
                ' matching tab being selected; with neither, lngProjektart stays 0 and nothing
                ' happens.
                If Not IsNothing(Main.DropFahrzeugMaschine) And (DirectCast(My.Application.MainWindow, Main).radtabitmFahrzeuge.IsSelected Or DirectCast(My.Application.MainWindow, Main).radtabitmGeräte.IsSelected) Then
                    lngProjektart = 1
                ElseIf Not IsNothing(Main.DropProjektArt) And DirectCast(My.Application.MainWindow, Main).radtabitmProjektarten.IsSelected Then
                    lngProjektart = 2
                    ' Only the ProjektArt path reads the checkbox, so for FahrzeugMaschine drops
                    ' bolProjektartAnwenden stays False.
                    bolProjektartAnwenden = DirectCast(My.Application.MainWindow, Main).chkProjektArtAnwenden.IsChecked.Value
                End If
                If lngProjektart > 0 Then
                    ' Only the first destination slot and its first resource decide the target
                    ' project.
                    thisDragDropSlot = TryCast(state.DestinationSlots.FirstOrDefault(), Telerik.Windows.Controls.ScheduleView.DragDropSlot)
                    If (thisDragDropSlot.Resources).Count > 0 Then

                        'hier die Ziel-Bauphase feststellen
                        thisResource = (thisDragDropSlot.Resources)(0)
                        thisProjektÜbersichtResource = CType(thisResource, ProjektÜbersichtResource)
                        thisStart = thisDragDropSlot.Start


                        ' Collects the phases of the target project, or, on the "Reparatur" row,
                        ' every repair phase, whose Beginn..Ende range includes the drop start,
                        ' both ends inclusive. Example: a drop on the 10th with phases 1st–15th
                        ' and 5th–20th yields two matches.
                        Dim MyBauphasen As New List(Of CommonPlanBZP.DataObjects.Bauphase)
                        For Each oBau As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                            If oBau.PrjNr = thisProjektÜbersichtResource.PrjNr Or
                                (thisProjektÜbersichtResource.ResourceName = "Reparatur" And oBau.Reparatur = True) Then
                                If thisStart >= oBau.Beginn AndAlso thisStart <= oBau.Ende Then
                                    MyBauphasen.Add(oBau)
                                End If
                            End If
                        Next

                        thisBauphase = Nothing

                        ' Zero matches: a device drop is refused with a message, while a
                        ' ProjektArt drop switches to applying to the whole project.
                        Select Case MyBauphasen.Count
                            Case 0
                                If lngProjektart = 1 Then
                                    MessageBox.Show("Sie müssen das Gerät bzw. das Fahrzeug einer Bauphase zuordnen.",
                                                    "ungültige Zuordnung", MessageBoxButton.OK, MessageBoxImage.Information)
                                Else
                                    If lngProjektart = 2 Then bolProjektartAnwenden = True
                                End If

                            Case 1
                                thisBauphase = MyBauphasen(0)

                            ' With several matches and project-wide application off, the user
                            ' picks one; with it on, thisBauphase stays Nothing and the whole
                            ' project is changed below.
                            Case Is > 1
                                If bolProjektartAnwenden = False Then
                                    'User fragen welche Bauphase er meint
                                    Dim myBauphaseSelect As New BauphaseSelect
                                    With myBauphaseSelect
                                        If thisProjektÜbersichtResource.ResourceName = "Reparatur" Then
                                            .txbInfo.Text = "Am: " & thisStart.ToString("dd.MM.yy") & " wurden mehrere Reparaturaufträge erfasst." & vbNewLine &
                                                            "Bitte wählen Sie den Auftrag aus der dem Gerät zugeordnet werden soll."
                                            .Title = "Auswahl Reparaturauftrag..."
                                        Else
                                            .txbInfo.Text = "Am: " & thisStart.ToString("dd.MM.yy") & " wurden dem Projekt: " & thisProjektÜbersichtResource.PrjBez & " mehrere Bauphasen zugeordnet." & vbNewLine &
                                                            "Bitte wählen Sie die Bauphase aus der das Gerät zugeordnet werden soll."
                                            .Title = "Auswahl Bauphase..."
                                        End If

                                        ' Items are added in the same order as MyBauphasen, so the
                                        ' combo's SelectedIndex maps directly back into that list.
                                        For Each oBauphase As CommonPlanBZP.DataObjects.Bauphase In MyBauphasen
                                            Dim myItem As New Telerik.Windows.Controls.RadComboBoxItem
                                            myItem.Content = oBauphase.Bezeichnung + IIf(thisProjektÜbersichtResource.ResourceName = "Reparatur", "  (Auftrag: " & oBauphase.PrjNr & ")", "")
                                            .radcboBauphase.Items.Add(myItem)
                                        Next
                                        .radcboBauphase.SelectedIndex = 0
                                        .ShowDialog()
                                        ' Cancelling the dialog abandons the drop without any
                                        ' change.
                                        If .Cancel = False Then
                                            thisBauphase = MyBauphasen(.radcboBauphase.SelectedIndex)
                                        Else
                                            Exit Sub
                                        End If
                                    End With
                                End If

                        End Select
                        ' A device drop reaches the insert only with a chosen phase, since
                        ' bolProjektartAnwenden is never True for lngProjektart 1.
                        If Not IsNothing(thisBauphase) Or bolProjektartAnwenden = True Then
                            Dim strMsg As String = ""
                            If lngProjektart = 1 Then
                                'bolProjektartAnwenden = False funktioniert nur im Gerätekontext!!
                                Dim blnMehrfachBelegung As Boolean = False

                                ' Double booking of the same phase is refused outright; a booking
                                ' elsewhere only needs the user's confirmation of the text built
                                ' by MaschineVerplant.
                                If MaschineVerplant(Main.DropFahrzeugMaschine, _
                                                    thisBauphase, strMsg, blnMehrfachBelegung) Then
                                    If blnMehrfachBelegung Then
                                        MessageBox.Show("Das Gerät bzw. Fahrzeug darf nicht mehrfach der gleichen Bauphase zugeordnet werden.",
                                                        "prüfe Planung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                        Exit Sub
                                    Else
                                        If MessageBox.Show(strMsg, "prüfe Planung...",
                                                           MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                                            Exit Sub
                                        End If
                                    End If
                                End If

                                BZPData.ProjektData.InsertResource(thisBauphase,
                                                                   Main.DropFahrzeugMaschine.FM_Index,
                                                                   "",
                                                                   2,
                                                                   1,
                                                                   True,
                                                                   Nothing)

                            ElseIf lngProjektart = 2 Then

                                ' The repair flag keeps repair phases and normal phases of the
                                ' same PrjNr apart in the lookups below.
                                Dim bolIsRep As Boolean = IIf(thisProjektÜbersichtResource.ResourceName = "Reparatur", True, False)

                                'Hier muss eine Bauphase oder mehr als eine dem Projekt übernommen werden
                                'in dem alle Bauphasen die dem Projekt zugeordnet sind gelesen werden
                                If bolProjektartAnwenden = True Then
                                    ' Project-wide: every phase of the project with the matching
                                    ' repair flag gets the new PA_Index, in the in-memory list
                                    ' AppSettings.ProjektÜbersichtBauphasen.
                                    Dim myProjektBauphasen = AppSettings.ProjektÜbersichtBauphasen.FindAll(Function(fc) fc.PrjNr = thisProjektÜbersichtResource.PrjNr And
                                                                                                                  fc.Reparatur = bolIsRep)
                                    ' Confirmation is asked only when more than one phase is
                                    ' affected; a PA_Index of 0 is worded as resetting the
                                    ' project.
                                    If myProjektBauphasen.Count > 1 Then
                                        If Main.DropProjektArt.PA_Index = 0 Then
                                            strMsg = "Das gesamte Projekt " & thisProjektÜbersichtResource.PrjBez & " (" & myProjektBauphasen.Count.ToString & " Bauphasen) zurücksetzen?"
                                        Else
                                            strMsg = "Das gesamte Projekt " & thisProjektÜbersichtResource.PrjBez & " (" & myProjektBauphasen.Count.ToString & " Bauphasen) als Projektart: " & Main.DropProjektArt.Bezeichnung & " definieren?"
                                        End If
                                        If MessageBox.Show(strMsg, "Zuordnung Projektart...",
                                                           MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                                            Exit Sub
                                        End If
                                    End If
                                    For Each oBau In myProjektBauphasen
                                        oBau.PA_Index = Main.DropProjektArt.PA_Index
                                    Next
                                Else
                                    ' Single phase: the cached entry is located by URL, so a
                                    ' chosen phase missing from the list is silently skipped.
                                    Dim myBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) fc.URL = thisBauphase.URL And
                                                                                                             fc.Reparatur = bolIsRep)
                                    If Not IsNothing(myBauphase) Then
                                        myBauphase.PA_Index = Main.DropProjektArt.PA_Index
                                    End If
                                End If
                                ' Clears the ProjektArt text of the matching project selection
                                ' entry.
                                Dim myProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(fc) fc.PrjNr = thisProjektÜbersichtResource.PrjNr And
                                                                                                    fc.Reparatur = bolIsRep)
                                If Not IsNothing(myProjektAuswahl) Then
                                    myProjektAuswahl.ProjektArt = String.Empty
                                End If

                            End If
                            ' The second argument tells SetDataProjekt whether the target row is
                            ' the repair row.
                            If thisProjektÜbersichtResource.ResourceName = "Reparatur" Then
                                BZPData.ProjektData.SetDataProjekt(thisProjektÜbersichtResource.PrjNr, True, True)
                            Else
                                BZPData.ProjektData.SetDataProjekt(thisProjektÜbersichtResource.PrjNr, False, True)
                            End If

                            ' Raised only after the data calls above, so listeners see the updated
                            ' state for this PrjNr.
                            RaiseEvent SaveAndUpdateAfterDragDrop(thisProjektÜbersichtResource.PrjNr, EventArgs.Empty)
                        End If
                    End If
                End If
            Else

                ' Ordinary drag of an existing appointment within the schedule view.
                If state.DestinationSlots.Count > 0 Then
                    Dim destinationSlot As Telerik.Windows.Controls.ScheduleView.Slot = state.DestinationSlots.ElementAtOrDefault(0)
                    Dim destinationDragDropSlot As Telerik.Windows.Controls.ScheduleView.DragDropSlot = DirectCast(destinationSlot, Telerik.Windows.Controls.ScheduleView.DragDropSlot)
                    Dim app As Telerik.Windows.Controls.ScheduleView.Appointment = DirectCast(DirectCast(destinationSlot, Telerik.Windows.Controls.ScheduleView.DragDropSlot).Appointment, Telerik.Windows.Controls.ScheduleView.Appointment)
                    If app.Start < Date.Today Or app.End < Date.Today Then
                    End If

                    ' The appointment takes the slot's exact start and end, so its duration
                    ' becomes the slot's span rather than its previous length.
                    app.Start = destinationDragDropSlot.Start
                    app.[End] = destinationDragDropSlot.[End]
                    RaiseMyEvent = True
                    RaiseEvent StartAppointmentEditingAfterDrop(app)
                End If

            End If

        Catch ex As Exception
            ' Errors from data calls or casts are shown to the user and the drop is dropped.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when the device is already planned in a way the caller must handle, with
    ''' bolMehrfachVerplanung marking a hard refusal and pstrInfoText a question to confirm; returns
    ''' False when no conflict was found.
    ''' </summary>
    Public Shared Function MaschineVerplant(ByVal maschine As DataObjects.FahrzeugMaschine,
                                            ByVal bauphaseZiel As CommonPlanBZP.DataObjects.Bauphase,
                                            ByRef pstrInfoText As String,
                                            ByRef bolMehrfachVerplanung As Boolean) As Boolean
        Try
            Dim strPrjNr As String = ""
            ' An empty result means no overlapping plan; the sentinel "InvalidResource" means the
            ' device is already in the target phase; any other text names where it is planned.
            Dim strGefunden As String = BZPData.ProjektData.GetDataResourceVerplantZeitraum(strPrjNr, maschine.FM_Index, bauphaseZiel)
            If strGefunden = "InvalidResource" Then
                ' Only set to True here, never reset, so the caller must pass False in.
                bolMehrfachVerplanung = True
                Return True
            End If
            If Not String.IsNullOrEmpty(strGefunden) Then
                ' Builds a yes/no question naming both the existing project and the target phase
                ' and project.
                pstrInfoText = "Gerät: " & maschine.Bezeichnung & vbNewLine & "ist bereits in Projekt: " & strGefunden & " verplant." & vbNewLine
                pstrInfoText = pstrInfoText & "Wollen Sie das Gerät zusätzlich der Bauphase: " & bauphaseZiel.Bezeichnung &
                                " (Projekt: " & bauphaseZiel.PrjNr & ") zuordnen?"
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' After showing the error the function ends without a Return, so it yields False and
            ' the caller goes ahead with the insert.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

End Class
