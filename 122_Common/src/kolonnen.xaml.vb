' A window for maintaining groups of employees ("Kolonnen") against a web server through
' SynchroData. On first render it loads all employees into the left grid and all groups into the
' combo box. Choosing a group loads its members into the right grid. Employees are dragged from
' the left grid onto the right one and removed there with the Delete key. Each edit sets Changed
' on the selected group, and switching groups, adding a group or closing then offers to save its
' member list. The left grid stays disabled until a group has been selected or created.
Imports System.ComponentModel
Imports Telerik.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.DragDrop.Behaviors
Imports Common.VB.Dialogs

Partial Public Class Kolonnen
    ''' <summary>
    ''' Only builds the XAML tree; drag handlers and data are set up later in the ContentRendered
    ''' handler, so nothing is loaded before the window first renders.
    ''' </summary>
    Public Sub New()

#Region "..."

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

#End Region  'alles unter InitializeComponent wird nicht vom Designer überschrieben !

    End Sub

#Region "zuordnen Mitarbeiter aus Liste zur Kolonne"

    ''' <summary>
    ''' Wires drag start, cursor feedback and completion to the employee grid and the drop to the
    ''' group member grid, so drags only go from left to right; called from the ContentRendered
    ''' handler.
    ''' </summary>
    Private Sub DefineDragDropManager()

        Try
            DragDropManager.AddDragInitializeHandler(radgrdMitarbeiter, AddressOf Evt_OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdMitarbeiter, AddressOf Evt_OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdMitarbeiter, AddressOf Evt_OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdKolonneMitarbeiter, AddressOf Evt_OnDrop)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the drag payload under the key "DragData", which the drop handler reads back;
    ''' OriginalSource must be a grid row whose DataContext is a Mitarbeiter, otherwise the cast
    ''' fails and the error is shown instead of starting the drag.
    ''' </summary>
    Private Sub Evt_OnDragInitialize(ByVal sender As Object, ByVal args As DragInitializeEventArgs)

        Try
            args.AllowedEffects = DragDropEffects.All

            Dim dragPayload As IDragPayload = DragDropPayloadManager.GeneratePayload(Nothing)
            dragPayload.SetData("DragData", CType(args.OriginalSource, FrameworkElement).DataContext)
            Dim row As Telerik.Windows.Controls.GridView.GridViewRow = CType(args.OriginalSource, Telerik.Windows.Controls.GridView.GridViewRow)
            Dim fieldData As String = DirectCast(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.Mitarbeiter).Name1

            args.Data = dragPayload
            ' The drag visual shows the employee's Name1 through the "TemplateDragObject" resource
            ' of LayoutRoot.
            args.DragVisual = New ContentControl() With {.Content = "Mitarbeiter: " & fieldData, .ContentTemplate = LayoutRoot.Resources("TemplateDragObject")}
            args.AllowedEffects = DragDropEffects.All

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Always shows the plain arrow cursor, whatever the drop effect; Handled keeps the default
    ''' drag cursor from replacing it.
    ''' </summary>
    Private Sub Evt_OnGiveFeedback(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)

        Try
            args.SetCursor(Input.Cursors.Arrow)
            args.Handled = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is removed from the employee grid after a drop, so the same employee stays available
    ''' for other groups.
    ''' </summary>
    Public Sub Evt_OnDragCompleted(ByVal sender As Object, ByVal args As DragDropCompletedEventArgs)
    End Sub

    Private Sub Evt_OnDrop(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragEventArgs)

        Try
            ' Without a selected group there is no target list to add to; this check also means
            ' the member grid's ItemsSource has already been set by the selection handler.
            If Not TypeOf sender Is RadGridView Or IsNothing(radcboKolonnen.SelectedItem) Then Return

            Dim dragData = DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")

            If TypeOf dragData Is DataObjects.Mitarbeiter Then
                Dim Mitarbeiter As DataObjects.Mitarbeiter = dragData
                Dim lstMitarbeiter As List(Of DataObjects.Mitarbeiter) = radgrdKolonneMitarbeiter.ItemsSource

                ' Duplicates are found by Nummer, not by object identity: dragging the employee
                ' with Nummer 17 a second time shows the message and adds nothing.
                If Not IsNothing(lstMitarbeiter.Find(Function(fc As DataObjects.Mitarbeiter) fc.Nummer = Mitarbeiter.Nummer)) Then
                    MessageBox.Show("Mitarbeiter: " & Mitarbeiter.Name1 & " wurde bereits der Kolonne zugeordnet.", "prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                End If

                ' A new object with only Name1, Nummer and ID_Mitarbeiter is added, so the group
                ' list never shares instances with the employee grid.
                Dim AddMitarbeiter As New DataObjects.Mitarbeiter With {.Name1 = Mitarbeiter.Name1, .Nummer = Mitarbeiter.Nummer, .ID_Mitarbeiter = Mitarbeiter.ID_Mitarbeiter}

                lstMitarbeiter.Add(AddMitarbeiter)
                ' A List(Of T) raises no change notifications, so the grid is rebound by hand to
                ' show the new row.
                radgrdKolonneMitarbeiter.ItemsSource = lstMitarbeiter
                radgrdKolonneMitarbeiter.Rebind()

                ' Marks the group dirty so switching, adding or closing will offer to save it.
                DirectCast(radcboKolonnen.SelectedItem, DataObjects.Kolonne).Changed = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region 'zuordnen Mitarbeiter aus Liste zur Kolonne

    ''' <summary>
    ''' Only offers to save; e is never cancelled, so the window closes whether the user answers
    ''' yes, no, or the save fails.
    ''' </summary>
    Private Sub Event_Kolonnen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        Try
            If Not IsNothing(radcboKolonnen.SelectedItem) AndAlso DirectCast(radcboKolonnen.SelectedItem, DataObjects.Kolonne).Changed Then 'sind Änderungen vorhanden ?
                KolonneChanged(radcboKolonnen.SelectedItem, True)                                                                    'Ja -> den Benutzer fragen ob diese gespeichert werden sollen.
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_Kolonnen_ContentRendered(sender As Object, e As EventArgs) Handles MyClass.ContentRendered

        Try
            SetInfoText("Bitte etwas Geduld, lade Mitarbeiter...")
            ' Re-enabled once a group is selected or created, so drops cannot happen before there
            ' is a target group.
            radgrdMitarbeiter.IsEnabled = False   'um während des Ladevorganges z.B. Drag&&Drop zu verhindern.

            DefineDragDropManager()               'init DragDropManager for MyKolonnen...

            ' The web call blocks the UI thread; SetInfoText above forces the message to render
            ' first.
            Dim lstMitarbeiter As List(Of DataObjects.Mitarbeiter) = SynchroData.GetDataMitarbeiterWebServer()

            SetInfoText(String.Empty)

            ' With no employees the window closes at once and groups are not loaded at all.
            If lstMitarbeiter.Count = 0 Then
                MessageBox.Show("Es wurden noch keine Mitarbeiter übertragen." & vbNewLine &
                                "Nutzen Sie hierzu die Funktion: Mitarbeiter und Lohnarten für ZeitApp im Menüpunkt Funktionen.", "Mitarbeiterauswahl...", MessageBoxButton.OK, MessageBoxImage.Information)

                Close()
            Else
                radgrdMitarbeiter.ItemsSource = lstMitarbeiter

                SetInfoText("Bitte etwas Geduld, lade Kolonnen...")

                Dim lstKolonnen As List(Of DataObjects.Kolonne) = SynchroData.GetDataKolonnenWebServer()

                If lstKolonnen.Count = 0 Then
                    MessageBox.Show("Es wurden noch keine Kolonnen definiert.", "Definition Kolonnen Mitarbeiter...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

                ' Bound even when empty so the add handler can search the list.
                radcboKolonnen.ItemsSource = lstKolonnen

                SetInfoText(String.Empty)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radcboKolonnen_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboKolonnen.SelectionChanged

        Try

            ' The group being left is saved first, while the member grid still holds its
            ' employees; reversing the order would save the new group's members under the old
            ' group's ID.
            If e.RemovedItems.Count > 0 Then
                ' Only the first item is used, as the combo box selects one group at a time.
                Dim MyKolonne As DataObjects.Kolonne = e.RemovedItems(0)
                If MyKolonne.Changed Then
                    KolonneChanged(MyKolonne, True)
                End If
            End If

            If e.AddedItems.Count > 0 Then
                Dim MyKolonne As DataObjects.Kolonne = e.AddedItems(0)
                SetInfoText("Bitte ewtas Geduld, lade Daten der Kolonne...")
                ' The fetched list replaces the grid's list, discarding any unsaved edits the user
                ' declined to keep.
                Dim lstMitarbeiter As List(Of DataObjects.Mitarbeiter) = SynchroData.GetDataKolonneMitarbeiterWebServer(MyKolonne.ID_Kolonne)
                radgrdKolonneMitarbeiter.ItemsSource = lstMitarbeiter
                SetInfoText(String.Empty)

                If radgrdMitarbeiter.IsEnabled = False Then
                    radgrdMitarbeiter.IsEnabled = True
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Offers to save the current group, then asks for a name; an empty or cancelled input (trimmed
    ''' to "") ends here.
    ''' </summary>
    Private Sub Event_radbtnKolonneAdd_Click(sender As Object, e As RoutedEventArgs) Handles radbtnKolonneAdd.Click

        Try
            If Not IsNothing(radcboKolonnen.SelectedItem) AndAlso DirectCast(radcboKolonnen.SelectedItem, DataObjects.Kolonne).Changed Then 'sind Änderungen vorhanden ?
                KolonneChanged(radcboKolonnen.SelectedItem, True)                                                                    'Ja -> den Benutzer fragen ob diese gespeichert werden sollen.
            End If

            Dim NeueKolonne As String = InputBox("Kolonne: ", "neue Kolonne anlegen...").Trim
            If String.IsNullOrEmpty(NeueKolonne) Then Return

            Dim lstKolonnen As List(Of DataObjects.Kolonne) = radcboKolonnen.ItemsSource
            ' The name match is exact and case-sensitive, so "Nord" and "nord" both count as new.
            Dim IstKolonne As DataObjects.Kolonne = lstKolonnen.Find(Function(fc As DataObjects.Kolonne) fc.Bezeichnung = NeueKolonne)

            If IsNothing(IstKolonne) Then     'Neue Kolonne ist noch nicht vorhanden
                SetInfoText("Bitte etwas Geduld, neue Kolonne wird gespeichert...")
                ' The insert result is not used; the new group is found again by name in the
                ' freshly reloaded list.
                SynchroData.InsertDataKolonneMitarbeiterWebServer(NeueKolonne.Trim)

                lstKolonnen = SynchroData.GetDataKolonnenWebServer()
                radcboKolonnen.ItemsSource = lstKolonnen
                SetInfoText(String.Empty)

                Dim NeueKolonneWebserver As DataObjects.Kolonne = lstKolonnen.Find(Function(fc As DataObjects.Kolonne) fc.Bezeichnung = NeueKolonne)
                If Not IsNothing(NeueKolonneWebserver) Then
                    ' Selecting it runs the selection handler, which loads its (empty) member list
                    ' and enables the employee grid.
                    radcboKolonnen.SelectedItem = NeueKolonneWebserver
                End If

                If radgrdMitarbeiter.IsEnabled = False Then
                    radgrdMitarbeiter.IsEnabled = True
                End If

            Else                              'Neue Kolonne existiert bereist.
                MessageBox.Show("Kolonne: " & NeueKolonne & " existiert bereits.", "Prüfe Kolonnen...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the member grid's whole current list under pKolonne's ID, so callers must only pass
    ''' the group whose members the grid is showing. If the user answers No or the save throws,
    ''' Changed stays True and the next trigger asks again.
    ''' </summary>
    Private Sub KolonneChanged(pKolonne As DataObjects.Kolonne, Optional pbolDialog As Boolean = True)

        Try
            If pbolDialog Then 'Dialog zeigen ?
                If MessageBox.Show("Wollen Sie die Änderungen in Kolonne: " & pKolonne.Bezeichnung & " übernehmen?", "prüfe Zuordnung...", MessageBoxButton.YesNo, MessageBoxImage.Information) <> MessageBoxResult.Yes Then
                    Return
                End If
            End If

            SetInfoText("Bitte etwas Geduld, Daten werden gespeichert...")

            Dim lstMitarbeiter As List(Of DataObjects.Mitarbeiter) = radgrdKolonneMitarbeiter.ItemsSource

            SynchroData.SetDataKolonneMitarbeiterWebServer(pKolonne.ID_Kolonne, lstMitarbeiter)

            ' Cleared only after the save call returned without an exception.
            pKolonne.Changed = False
            SetInfoText(String.Empty)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the text, then synchronously runs RefreshInfoText at Background priority; the
    ''' dispatcher first handles the pending higher-priority work, including rendering, so the text
    ''' appears before the blocking web call that follows. CrossAppDomainDelegate serves only as a
    ''' parameterless delegate type matching RefreshInfoText.
    ''' </summary>
    Private Sub SetInfoText(pstrInfotext As String)

        Try
            Dim txbInfoTemp As TextBlock = txbInfo

            With txbInfoTemp
                .Text = pstrInfotext
                .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background, Nothing)
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub RefreshInfoText()
        txbInfo.UpdateLayout()
    End Sub

    Private Sub Event_radbtnKolonneDelete_Click(sender As Object, e As RoutedEventArgs) Handles radbtnKolonneDelete.Click

        Try
            If IsNothing(radcboKolonnen.SelectedItem) Then
                MessageBox.Show("Wählen Sie zunächst die Kolonne aus die gelöscht werden soll.", "Kolonne löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            Dim MyKolonne As DataObjects.Kolonne = radcboKolonnen.SelectedItem

            If MessageBox.Show("Wollen Sie die Kolonne: " & MyKolonne.Bezeichnung & " löschen?", "Kolonne löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MyKolonne.Changed = False   'bewußt, stets das Löschen erlauben, egal ob Kolonne geändert...

                ' The group is deleted on the server, and the combo box is then reloaded from the
                ' server rather than edited locally.
                SynchroData.DeleteDataKolonneMitarbeiterWebServer(MyKolonne.ID_Kolonne)

                Dim lstKolonnen As List(Of DataObjects.Kolonne) = SynchroData.GetDataKolonnenWebServer()

                radcboKolonnen.ItemsSource = lstKolonnen
                radcboKolonnen.SelectedItem = Nothing
                ' A new empty list clears the member grid while keeping ItemsSource castable to a
                ' List for later handlers.
                radgrdKolonneMitarbeiter.ItemsSource = New List(Of DataObjects.Mitarbeiter)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radbtnClose_Click(sender As Object, e As RoutedEventArgs) Handles radbtnClose.Click

        Try
            ' Goes through the Closing handler, which may still offer to save.
            Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click

        Try
            If Not IsNothing(radcboKolonnen.SelectedItem) Then
                ' Saves without asking and even when Changed is False; the window stays open.
                KolonneChanged(radcboKolonnen.SelectedItem, False)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radgrdKolonneMitarbeiter_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles radgrdKolonneMitarbeiter.KeyUp

        Try
            If e.Key = Input.Key.Delete Then
                Dim MyMitarbeiter As DataObjects.Mitarbeiter = radgrdKolonneMitarbeiter.SelectedItem
                If IsNothing(MyMitarbeiter) Then Return

                Dim lstMitarbeiter As List(Of DataObjects.Mitarbeiter) = radgrdKolonneMitarbeiter.ItemsSource
                ' Removes the selected object itself from the bound list; the grid's items are the
                ' same instances as the list.
                lstMitarbeiter.Remove(MyMitarbeiter)

                With radgrdKolonneMitarbeiter
                    .ItemsSource = lstMitarbeiter
                    .Rebind()

                    ' After removing one of three rows, the first of the remaining two is selected
                    ' and the grid refocused, so pressing Delete again removes the next one.
                    If CType(.ItemsSource, List(Of DataObjects.Mitarbeiter)).Count > 0 Then
                        .SelectedItem = CType(.ItemsSource, List(Of DataObjects.Mitarbeiter))(0)
                        .Focus()
                    End If
                End With

                ' Marks the group dirty like a drop does, so the removal is offered for saving.
                DirectCast(radcboKolonnen.SelectedItem, DataObjects.Kolonne).Changed = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
