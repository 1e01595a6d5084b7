' Backs one project tile of the planner: a user control whose Tag holds the project number and
' whose Reparatur flag selects the project or repair variant, and nearly every handler uses that
' pair to find its entry in AppSettings.Projekte or AppSettings.ProjektList. The project tab lists
' the staff, vehicles and machines assigned to it, accepts drops of such objects and raises shared
' events so that outside code adds, moves or deletes positions, while row buttons toggle flags and
' save through PlanData.ProjektData. A pictures tab builds a folder list from the customer's
' document tree, pages through downscaled images, and reads or writes the sidecar text files and
' voice notes stored beside them. Notes, info text, start time and a weather tab read and save
' data for the day in AppSettings.SelectedDate. Several handlers reach into the main window's tile
' view to minimize or maximize the tiles of sibling controls, so tab changes in one tile can
' change the state of others.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Microsoft.Win32
Imports Telerik
Imports Telerik.Windows.Controls
Imports System.Globalization

Partial Public Class WinPlanerProjekt
    Inherits UserControl

    Private _DropProjektPosition As DataObjects.DataObjectProjektPosition = Nothing
    Private _DragProjektPosition As DataObjects.DataObjectProjektPosition = Nothing
    Private _ListBoxDragPossible As System.Windows.Media.Brush = New System.Windows.Media.SolidColorBrush(Colors.Orange)

    ''' <summary>
    ''' These events are Shared, so every subscriber hears them from every instance of this control,
    ''' and the sender has to carry what identifies the change: the dropped data object for
    ''' PositionAddNew and PositionMove, the row GUID string for PositionDelete, the project for
    ''' ProjektDeleteWithFeedback, and the control itself for the refresh and layout events.
    ''' </summary>
    Public Shared Event PositionAddNew As EventHandler

    Public Shared Event PositionMove As EventHandler

    Public Shared Event PositionDelete As EventHandler

    Public Shared Event ProjektAddNew As EventHandler

    Public Shared Event ProjektDeleteWithFeedback As EventHandler

    Public Shared Event RefreshTagesplanungFromProjekt As EventHandler

    Public Shared Event UpdateLayoutPlanungFromProjekt As EventHandler

    Private _strGUID As String
    ''' <summary>
    ''' Trimmed text of the picture info box, taken when the box gains focus; on LostFocus the
    ''' sidecar file is written only when the trimmed text differs from this snapshot.
    ''' </summary>
    Private _strZusatzText As String
    ''' <summary>
    ''' Player for voice notes; MediaPlay closes and replaces it on every playback, so only one note
    ''' plays at a time and the stop menu item always acts on the current player.
    ''' </summary>
    Private _medSprachnotiz As New MediaPlayer
    ''' <summary>
    ''' Selected date captured when the notes box gains focus, so the save on LostFocus goes to the
    ''' day the text was typed for, even if the planner date changes before focus leaves.
    ''' </summary>
    Private _datNotizenChanged As Date
    ''' <summary>
    ''' Combo box index saved when the standard-project drop-down opens; DropDownClosed puts it back
    ''' when the new choice is refused.
    ''' </summary>
    Private _intRestoreIndex As Integer = 0
    Private _Reparatur As Boolean
    ''' <summary>
    ''' Together with the project number in Tag, this flag tells the project and repair variants of
    ''' one number apart; most lookups compare both, and the picture paths use it to choose the
    ''' 'Reparatur' or 'Projekt' folder.
    ''' </summary>
    Public Property Reparatur() As Boolean
        Get
            Return Me._Reparatur
        End Get
        Set(ByVal value As Boolean)
            Me._Reparatur = value
        End Set
    End Property

    Private _RestoreColWidthBezeichnung As Integer
    ''' <summary>
    ''' Column width for the standard-project description that is put back on all positions after a
    ''' position delete; zero means there is nothing to restore, and the delete handler sets it to
    ''' zero once it has been applied.
    ''' </summary>
    Public Property RestoreColWidthBezeichnung() As Integer
        Get
            Return Me._RestoreColWidthBezeichnung
        End Get
        Set(ByVal value As Integer)
            Me._RestoreColWidthBezeichnung = value
        End Set
    End Property


    ''' <summary>
    ''' Sets the control's XmlLanguage from the current culture, because WPF bindings otherwise
    ''' format dates and numbers as en-US whatever the system settings are.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)

    End Sub

    ''' <summary>
    ''' Attaches the Telerik drag-and-drop handlers to the position list. A Static local in an
    ''' instance method lives per instance in VB, so when Loaded fires again for the same control
    ''' the handlers are not attached a second time, which would make each drop raise its events
    ''' twice.
    ''' </summary>
    Private Sub Event_radlstProjekt_Loaded(sender As Object, e As RoutedEventArgs)

        Static bolLoaded As Boolean = False

        Try

            If bolLoaded = False Then
                Telerik.Windows.DragDrop.DragDropManager.AddDragInitializeHandler(radlstProjekt, New Telerik.Windows.DragDrop.DragInitializeEventHandler(AddressOf OnDragInitialize))
                Telerik.Windows.DragDrop.DragDropManager.AddGiveFeedbackHandler(radlstProjekt, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf OnGiveFeedback))
                Telerik.Windows.DragDrop.DragDropManager.AddDragDropCompletedHandler(radlstProjekt, New Telerik.Windows.DragDrop.DragDropCompletedEventHandler(AddressOf OnDragCompleted))
                Telerik.Windows.DragDrop.DragDropManager.AddDropHandler(radlstProjekt, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf OnDrop))
                bolLoaded = True
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the drag payload from the DataContext of the element the drag started on and stores
    ''' it under the key 'DragData', which OnDrop reads back. The drag visual shows 'verschiebe:
    ''' &lt;name&gt;...' only when the source is a grid row bound to a position; any other source
    ''' gets an empty text in the same template.
    ''' </summary>
    Private Sub OnDragInitialize(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragInitializeEventArgs)
        args.AllowedEffects = DragDropEffects.All
        Dim dragPayload As Telerik.Windows.DragDrop.Behaviors.IDragPayload = Telerik.Windows.DragDrop.DragDropPayloadManager.GeneratePayload(Nothing)
        dragPayload.SetData("DragData", DirectCast(args.OriginalSource, FrameworkElement).DataContext)

        Dim strInfo As String = String.Empty
        If TypeOf args.OriginalSource Is Telerik.Windows.Controls.GridView.GridViewRow Then
            If TypeOf DirectCast(args.OriginalSource, Telerik.Windows.Controls.GridView.GridViewRow).DataContext Is DataObjects.DataObjectProjektPosition Then
                strInfo = "verschiebe: " & DirectCast(DirectCast(args.OriginalSource, FrameworkElement).DataContext, DataObjects.DataObjectProjektPosition).Name & "..."
            End If
        End If
        args.Data = dragPayload
        ' TryCast yields Nothing when the resource is missing or is not a DataTemplate; the text
        ' is then shown without the template.
        args.DragVisual = New ContentControl() With {.Content = strInfo, .ContentTemplate = TryCast(Me.LayoutRoot.Resources("TemplateDragObject"), DataTemplate)}
        args.AllowedEffects = DragDropEffects.All
    End Sub

    ''' <summary>
    ''' Forces the arrow cursor for the whole drag; setting Handled keeps the default drag cursors
    ''' from being applied.
    ''' </summary>
    Private Sub OnGiveFeedback(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
        args.SetCursor(Input.Cursors.Arrow)
        args.Handled = True
    End Sub

    Public Sub OnDragCompleted(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragDropCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Accepts drops only onto a list box or grid view. The target project (Tag and Reparatur) is
    ''' written onto the dropped object before the event is raised, so subscribers read the
    ''' destination from the object itself: an existing position raises PositionMove, while an
    ''' employee or a vehicle or machine raises PositionAddNew.
    ''' </summary>
    Private Sub OnDrop(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragEventArgs)

        Dim objPayload As Object = Telerik.Windows.DragDrop.DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")
        Dim strProjektzuordnung As String = CStr(Me.Tag)
        Dim bolReparatur As Boolean = Me.Reparatur

        If TypeOf sender Is Telerik.Windows.Controls.RadListBox Or TypeOf sender Is Telerik.Windows.Controls.RadGridView Then
            If TypeOf objPayload Is DataObjects.DataObjectProjektPosition Then
                Dim objProjektPosition As DataObjects.DataObjectProjektPosition = DirectCast(objPayload, DataObjects.DataObjectProjektPosition)
                objProjektPosition.Projektzuordnung = strProjektzuordnung
                objProjektPosition.ProjektzuordnungReparatur = bolReparatur
                RaiseEvent PositionMove(objProjektPosition, EventArgs.Empty)
            ElseIf TypeOf objPayload Is DataObjects.DataObjectMitarbeiter Then
                Dim objMitarbeiter As DataObjects.DataObjectMitarbeiter = DirectCast(objPayload, DataObjects.DataObjectMitarbeiter)
                objMitarbeiter.Projektzuordnung = strProjektzuordnung
                objMitarbeiter.ProjektzuordnungReparatur = bolReparatur

                ' Inactive employees may still be dropped onto the standard project (number
                ' 99999999, shown as 'Standardprojekt' elsewhere in this control), but not onto
                ' any other project. Projektzuordnung and ProjektzuordnungReparatur are already
                ' set on the object at this point, even when the drop is refused.
                If objMitarbeiter.Aktiv = False And strProjektzuordnung <> "99999999" Then
                    MessageBox.Show(objMitarbeiter.Name1 & " ist in VelveLor als inaktiv für Planer bzw. BZP definiert", "Prüfe Mitarbeiter-Status...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                RaiseEvent PositionAddNew(objMitarbeiter, EventArgs.Empty)
                ' Items.Refresh re-reads the bound list so that a row added by a PositionAddNew
                ' subscriber appears; the move branch does not refresh here.
                DirectCast(radlstProjekt, ItemsControl).Items.Refresh()

            ElseIf TypeOf objPayload Is DataObjects.DataObjectFahrzeugMaschine Then
                Dim objFahrzeugMaschine As DataObjects.DataObjectFahrzeugMaschine = DirectCast(objPayload, DataObjects.DataObjectFahrzeugMaschine)
                objFahrzeugMaschine.Projektzuordnung = strProjektzuordnung
                objFahrzeugMaschine.ProjektzuordnungReparatur = bolReparatur

                RaiseEvent PositionAddNew(objFahrzeugMaschine, EventArgs.Empty)
                DirectCast(radlstProjekt, ItemsControl).Items.Refresh()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Toggles the VM or NM flag of the row whose GUID is in the button's Tag; the button's Name
    ''' picks the flag. The project is then saved for the selected date together with that row GUID.
    ''' The save also runs when no project or row matched, and a button with any other name changes
    ''' nothing but still triggers the save.
    ''' </summary>
    Private Sub Event_btnVMNM_Click(sender As Object, e As RoutedEventArgs)

        Try

            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur
            Dim strRowGUID As String = CStr(DirectCast(sender, Button).Tag)

            ' Matched by project number only, so when a project and a repair entry share a number,
            ' the first one in AppSettings.Projekte is used.
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strProjektzuordnung)

            If Not IsNothing(objProjekt) Then
                For Each objProjektPosition As DataObjects.DataObjectProjektPosition In objProjekt.ItemsSource
                    If objProjektPosition.GUID = strRowGUID Then

                        If DirectCast(sender, Button).Name = "btnVM" Then
                            ' IIf returns the negation of the current flag, so each click flips
                            ' it.
                            objProjektPosition.VM = IIf(objProjektPosition.VM, False, True)
                        ElseIf DirectCast(sender, Button).Name = "btnNM" Then
                            objProjektPosition.NM = IIf(objProjektPosition.NM, False, True)
                        End If
                        Exit For

                    End If
                Next
            End If

            PlanData.ProjektData.SetDataProjekt(strProjektzuordnung, bolReparatur, AppSettings.SelectedDate, strRowGUID, Nothing, True)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Toggles BL or TL on the clicked row and clears the same flag on every other row of the
    ''' project, so after each click at most one row carries BL and at most one carries TL. A row
    ''' with Nummer '9999' is refused with the 'Vorplanung' message before anything changes.
    ''' </summary>
    Private Sub Event_btnBLTL_Click(sender As Object, e As RoutedEventArgs)

        Dim strRowGUID As String = CStr(DirectCast(sender, Button).Tag)

        Try

            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strProjektzuordnung)

            If Not IsNothing(objProjekt) Then

                Dim objProjektPosition As DataObjects.DataObjectProjektPosition = objProjekt.ItemsSource.Find(Function(fc As DataObjects.DataObjectProjektPosition) fc.GUID = strRowGUID)
                If Not IsNothing(objProjektPosition) Then
                    If objProjektPosition.Nummer = "9999" Then
                        MessageBox.Show("Diese Auswahl ist bei: 'Vorplanung' nicht zulässig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If

                ' One pass over all rows: the clicked row is flipped and every other row is
                ' switched off. Example with rows A (BL set) and B: clicking BL on B leaves A off
                ' and B on, and clicking BL on B again leaves both off.
                For Each objProjektPosition In objProjekt.ItemsSource
                    If objProjektPosition.GUID = strRowGUID Then

                        If DirectCast(sender, Button).Name = "btnBL" Then
                            objProjektPosition.BL = IIf(objProjektPosition.BL, False, True)
                            'bei BL gesetzt dann Kennzeichnung BL-Fahrzeug hinzufügen
                            If objProjektPosition.BL Then
                                objProjektPosition.Image = "/WinPlaner;component/Graphics/bauleiter_16.png"
                            Else
                                objProjektPosition.Image = "/WinPlaner;component/Graphics/worker_16.png"
                            End If
                        ElseIf DirectCast(sender, Button).Name = "btnTL" Then
                            objProjektPosition.TL = IIf(objProjektPosition.TL, False, True)
                        End If

                    Else

                        ' Clearing BL on the other rows also resets their icon to the worker
                        ' image, which keeps icon and flag in step on every row.
                        If DirectCast(sender, Button).Name = "btnBL" Then
                            objProjektPosition.BL = False
                            objProjektPosition.Image = "/WinPlaner;component/Graphics/worker_16.png"
                        ElseIf DirectCast(sender, Button).Name = "btnTL" Then
                            objProjektPosition.TL = False
                        End If

                    End If

                Next
            End If
            ' Saved without a row GUID because several rows may have changed.
            PlanData.ProjektData.SetDataProjekt(strProjektzuordnung, bolReparatur, AppSettings.SelectedDate, Nothing, Nothing, True)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the project by number and Reparatur and passes the delete to the subscribers of
    ''' ProjektDeleteWithFeedback, with PrjDeleteWithFeedbackEventArgs whose DeleteWithDialog is
    ''' True; nothing is removed in this method.
    ''' </summary>
    Private Sub Event_btnProjektLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnProjektLöschen.Click

        Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = Me.Tag And fc.Reparatur = Me.Reparatur)
        If Not IsNothing(objProjekt) Then
            Dim objArgs As New PrjDeleteWithFeedbackEventArgs With {.DeleteWithDialog = True}
            RaiseEvent ProjektDeleteWithFeedback(objProjekt, objArgs)
        End If

    End Sub

    ''' <summary>
    ''' Hands this project number and variant to Bautagebuch for the construction diary.
    ''' </summary>
    Private Sub Event_btnBautagebuch_Click(sender As Object, e As RoutedEventArgs) Handles btnBautagebuch.Click
        Try
            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur
            Bautagebuch.BautagebuchBearbeitenUndHochladen(strProjektzuordnung, bolReparatur)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Opens hour entry for the whole project: an empty GUID together with project mode makes
    ''' OpenStundenerfassung list all employees instead of a single row.
    ''' </summary>
    Private Sub Event_btnProjektStdErfassung_Click(sender As Object, e As RoutedEventArgs) Handles btnProjektStdErfassung.Click

        Try
            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur
            Dim strRowGUID As String = String.Empty
            OpenStundenerfassung(strRowGUID, True)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Flips the pinned state, writing the new value to the database first and then to the
    ''' in-memory project, and raises UpdateLayoutPlanungFromProjekt so subscribers can rearrange
    ''' the planning layout.
    ''' </summary>
    Private Sub Event_btnProjektPinned_Click(sender As Object, e As RoutedEventArgs) Handles btnProjektPinned.Click

        Try

            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur

            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(f As DataObjects.DataObjectProjekt) f.PrjNr = strProjektzuordnung And f.Reparatur = bolReparatur)
            If Not IsNothing(objProjekt) Then
                Dim bolNewPinned As Boolean = objProjekt.Pinned
                ' IIf gives the negation of the stored state: a pinned project becomes unpinned
                ' and the reverse.
                PlanData.ProjektData.SetDataPinned(strProjektzuordnung, bolReparatur, IIf(bolNewPinned = True, False, True))
                objProjekt.Pinned = IIf(bolNewPinned = True, False, True)

                RaiseEvent UpdateLayoutPlanungFromProjekt(Me, EventArgs.Empty)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one position after several checks. An employee with booked hours cannot be removed.
    ''' A row of the standard project whose resource entry spans several days offers a choice
    ''' between removing it from the current day only and removing the whole period along with
    ''' booked wage values; the second choice ends with RefreshTagesplanungFromProjekt instead of
    ''' PositionDelete. Every other row is removed after a yes/no confirmation by raising
    ''' PositionDelete with the row GUID.
    ''' </summary>
    Private Sub Event_btnPositionLöschen_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim bolPositionDelete As Boolean = True
            ' The row is found in the list bound to radlstProjekt by the GUID held in the
            ' RadButton's Tag.
            Dim objProjektPosition As DataObjects.DataObjectProjektPosition = DirectCast(DirectCast(radlstProjekt, ItemsControl).ItemsSource, List(Of DataObjects.DataObjectProjektPosition)).Find(Function(fc As DataObjects.DataObjectProjektPosition) fc.GUID = DirectCast(sender, Telerik.Windows.Controls.RadButton).Tag)
            If Not IsNothing(objProjektPosition) Then

                Dim strType As String = ""
                ' Typ 0, 1 and 2 map to Mitarbeiter, Fahrzeug and Gerät, here and in the dialog
                ' text further down; any other Typ leaves the caption prefix empty.
                Select Case objProjektPosition.Typ
                    Case 0
                        strType = "Mitarbeiter"
                    Case 2
                        strType = "Gerät"
                    Case 1
                        strType = "Fahrzeug"
                End Select

                If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                    Dim singStundengesamt As Single = 0.0
                    ' Only wage types with positive hours count. Example: entries with 3.5, 0 and
                    ' 4 hours add up to 7.5, the message shows '7.50 Stunden' and the delete is
                    ' refused; a sum of 0 lets the delete continue.
                    Dim objLAList As List(Of DataObjects.DataObjectLohnart) = objProjektPosition.StdLohnart.FindAll(Function(fc As DataObjects.DataObjectLohnart) fc.Stunden > 0)
                    If objLAList.Count > 0 Then
                        For Each objLA As DataObjects.DataObjectLohnart In objLAList
                            singStundengesamt += objLA.Stunden
                        Next
                    End If

                    If singStundengesamt > 0.0 Then
                        MessageBox.Show("Mitarbeiter: " & objProjektPosition.Name & " kann nicht gelöscht werden da am: " & AppSettings.SelectedDate.ToString("dd.MM.yyyy") & Space(1) & Space(1) & singStundengesamt.ToString("0.00") & " Stunden in der Nachkalkulation verbucht wurden.", "Lohnwerte löschen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        Exit Sub
                    End If

                End If


                Dim strProjekt As String = String.Empty
                'wenn es sich beim löschen um ein Standardprojekt handelt, sollte der Benutzer gefragt werden ob für einen bestimmten Zeitraum gelöscht werden soll.
                If objProjektPosition.PrjNr = "99999999" Then
                    strProjekt = "Standardprojekt"
                    Dim datStart As Date
                    Dim datEnde As Date
                    ' A failed lookup, or a period that ends on its start day, skips the dialog
                    ' and falls through to the normal confirmation. DateDiff counts calendar-day
                    ' boundaries: start and end on the same day give 0, while a start on day 1 and
                    ' an end on day 3 give 2 and open the dialog.
                    If PlanData.ProjektData.GetDataStdProjektMitarbeiter(objProjektPosition.Nummer, objProjektPosition.StdPrjIndex, AppSettings.SelectedDate, datStart, datEnde) = True Then
                        If DateDiff(DateInterval.Day, datStart, datEnde) > 0 Then
                            ' The dialog's info line names the resource type, the name and the
                            ' standard-project description; its two radio buttons show the
                            ' selected day and the full period as dd.MM.yy.
                            Dim objFrm As New FehlzeitLöschen
                            Select Case objProjektPosition.Typ
                                Case 0
                                    objFrm.txbInfo.Text = "Mitarbeiter: "
                                Case 1
                                    objFrm.txbInfo.Text = "Fahrzeug: "
                                Case 2
                                    objFrm.txbInfo.Text = "Gerät: "
                            End Select
                            objFrm.txbInfo.Text &= objProjektPosition.Name & " (" & objProjektPosition.StdPrjBezeichnung & ")"
                            objFrm.radTagesplanung.Content = "aus der Tagesplanung am " & AppSettings.SelectedDate.ToString("dd.MM.yy") & " löschen, oder..."
                            objFrm.radZeitraum.Content = "für den kompletten Zeitraum: " & datStart.ToString("dd.MM.yy") & " bis " & datEnde.ToString("dd.MM.yy") & " löschen"
                            objFrm.ShowDialog()
                            If objFrm.Cancel Then
                                Exit Sub
                            End If
                            ' 'Only this day' skips the yes/no prompt below, because the choice
                            ' was already made in the dialog; PositionDelete is still raised.
                            If objFrm.radTagesplanung.IsChecked Then
                                bolPositionDelete = False
                            ElseIf objFrm.radZeitraum.IsChecked Then
                                ' 'Whole period' removes the resource entries from datStart to
                                ' datEnde in the database and, for employees, the wage values
                                ' booked in that range as well.
                                PlanData.ProjektData.DeleteStdPrjResourceZeitraum(objProjektPosition.Nummer, objProjektPosition.FM_Index, objProjektPosition.StdPrjIndex, datStart, datEnde)
                                If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                                    Dim intLoschanzahl As Integer = PlanData.ProjektData.DeleteLohnwerteMitarbeiterProjektDatumSelektiv(objProjektPosition.Nummer, objProjektPosition.PrjNr, objProjektPosition.ProjektzuordnungReparatur, datStart, datEnde)
                                    If intLoschanzahl > 0 Then
                                        ' The text is singular for one booking and plural
                                        ' otherwise; for example, 3 gives 'lagen 3 Buchungen'.
                                        MessageBox.Show("Für diesen Zeitraum " & IIf(intLoschanzahl = 1, "lag eine Buchung", "lagen " & intLoschanzahl.ToString & " Buchungen") & " in der Nachkalkuation vor." & ControlChars.NewLine & "Diese wurden ebenfalls gelöscht.", "Prüfe Lohnwerte aus der Nachkalkulaton...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    End If
                                End If
                                ' The day view is rebuilt through the event and the method
                                ' returns, so PositionDelete is not raised in this case.
                                RaiseEvent RefreshTagesplanungFromProjekt(Me, EventArgs.Empty)
                                Exit Sub

                            End If
                            objFrm = Nothing

                        End If
                    End If

                Else
                    strProjekt = objProjektPosition.PrjNr
                End If

                ' When the dialog closed with neither radio button checked, the flow also arrives
                ' at this confirmation.
                If bolPositionDelete Then
                    If MessageBox.Show(objProjektPosition.Name & " aus Projekt: " & strProjekt & " entfernen?", strType & " löschen?", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                End If

                ' Subscribers receive the row GUID as sender and carry out the removal; the
                ' refresh below shows the result.
                RaiseEvent PositionDelete(objProjektPosition.GUID, EventArgs.Empty)

                'zwischenzeitlich vorgenommene Änderungen in "Bezeichnung StdPrj" sollen wieder zurückgestellt werden.
                If Not IsNothing(RestoreColWidthBezeichnung) Then
                    ' Applied to every position of every loaded project, then reset to zero so
                    ' that the width is restored only once.
                    If RestoreColWidthBezeichnung > 0 Then
                        For Each objProjekt As DataObjects.DataObjectProjekt In AppSettings.Projekte
                            objProjekt.ItemsSource.ForEach(Sub(fc As DataObjects.DataObjectProjektPosition)
                                                               fc.StdBezeichnungColWidth = Me.RestoreColWidthBezeichnung
                                                           End Sub)
                        Next
                        RestoreColWidthBezeichnung = 0
                    End If
                End If

                DirectCast(radlstProjekt, ItemsControl).Items.Refresh()

            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Opens hour entry for one row; the button's Tag holds the row GUID.
    ''' </summary>
    Private Sub Event_btnArbeitszeit_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim strGUID As String = CStr(DirectCast(sender, Button).Tag)
            OpenStundenerfassung(strGUID, False)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the ProjektStdErfassung dialog in one of two modes. Project mode gives all employee
    ''' rows except Nummer '9999' to the project tab and disables the employee tab; row mode fills
    ''' the employee tab for one row and disables the project tab. After the dialog closes, the
    ''' position list is refreshed so that edited hours appear. The project is matched by number
    ''' only, and the dialog receives the number and Reparatur of the project that was found.
    ''' </summary>
    Private Sub OpenStundenerfassung(ByVal pstrGUID As String, Optional ByVal pbolIsProjektModus As Boolean = False)
        Try
            Dim bolExistLohnartImport As Boolean = False
            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strProjektzuordnung)
            If Not IsNothing(objProjekt) Then

                If pbolIsProjektModus Then
                    Dim objProjektMitarbeiterList As New List(Of DataObjects.DataObjectProjektPosition)
                    For Each objProjektPosition As DataObjects.DataObjectProjektPosition In objProjekt.ItemsSource
                        ' Employee rows with Nummer '9999' are left out; if no rows remain, the
                        ' dialog is not opened.
                        If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter And objProjektPosition.Nummer <> "9999" Then
                            objProjektMitarbeiterList.Add(objProjektPosition)
                        End If
                    Next
                    If objProjektMitarbeiterList.Count = 0 Then
                        MessageBox.Show("dem Projekt: " & objProjekt.PrjNr & " wurden keine Mitarbeiter zugeordnet.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    Dim objFrm As New ProjektStdErfassung With {.PrjNr = objProjekt.PrjNr, .Reparatur = objProjekt.Reparatur, .GUID = pstrGUID, .WindowStartupLocation = WindowStartupLocation.CenterScreen}
                    ' The title shows 'Standardprojekt' for project 99999999, otherwise the number
                    ' followed by the search term in brackets.
                    objFrm.Title = IIf(objProjekt.PrjNr = "99999999", "Standardprojekt", objProjekt.PrjNr & " (" & objProjekt.Suchbegriff & ")")
                    objFrm.radtabitmProjektStdErfassungMitarbeiter.IsEnabled = False
                    objFrm.radtabitmProjektStdErfassungProjekt.IsSelected = True
                    objFrm.radgrdArbeitszeitenProjekt.ItemsSource = objProjektMitarbeiterList
                    objFrm.ShowDialog()

                Else

                    Dim objProjektPosition As DataObjects.DataObjectProjektPosition = objProjekt.ItemsSource.Find(Function(fc As DataObjects.DataObjectProjektPosition) fc.GUID = pstrGUID)

                    If Not IsNothing(objProjektPosition) Then

                        'sollte es sich um einen Mitarbeiter handeln für den bereits Zeiten aus der ZeitApp importiert wurden, soll die Eingabe gesperrt und auch nicht mehr gespeichert werden.
                        'Falls der Benutzer noch Änderungen vornehmen will, muss er dazu das Modul: Lohnwerte buchen öffnen.
                        If IsNothing(objProjektPosition.StdLohnart.Find(Function(fc As DataObjects.DataObjectLohnart) fc.ImpoZeitApp = True)) = False Then
                            MessageBox.Show("Für Mitarbeiter: " & objProjektPosition.Name & " wurden bereits Arbeitszeiten aus der Codex ZeitApp importiert." & ControlChars.NewLine & "Falls Sie noch Korrekturen vornehmen wollen können Sie diese über das Modul: Lohnwerte buchen." & ControlChars.NewLine & "Änderungen sind der folgenden Maske nicht möglich.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                            ' This flag is used only in the branch for ordinary projects below,
                            ' where it makes the grid read-only and disables OK.
                            bolExistLohnartImport = True
                        End If
                        ' This check runs after the import check, so a '9999' row with imported
                        ' times shows both messages before returning.
                        If objProjektPosition.Nummer = "9999" Then
                            MessageBox.Show("Diese Auswahl ist bei: 'Vorplanung' nicht zulässig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                        End If
                    End If

                    Dim objFrm As New ProjektStdErfassung With {.PrjNr = objProjekt.PrjNr, .Reparatur = objProjekt.Reparatur, .GUID = pstrGUID, .WindowStartupLocation = WindowStartupLocation.CenterScreen}
                    objFrm.Title = IIf(objProjekt.PrjNr = "99999999", "Standardprojekt", objProjekt.PrjNr & " (" & objProjekt.Suchbegriff & ")")
                    objFrm.radtabitmProjektStdErfassungProjekt.IsEnabled = False
                    objFrm.radtabitmProjektStdErfassungMitarbeiter.IsSelected = True

                    Dim objProjektPositionSelected As DataObjects.DataObjectProjektPosition = objProjekt.ItemsSource.Find(Function(fc As DataObjects.DataObjectProjektPosition) fc.GUID = pstrGUID)
                    If IsNothing(objProjektPositionSelected) = False Then
                        objFrm.radArbStdMitarbeiter.Content = objProjektPositionSelected.Name
                        ' A standard-project row books on exactly one wage type, the one selected
                        ' for its standard project; the grid then shows only that entry, carrying
                        ' the row's current hours for it or 0 if the row has none.
                        If objProjekt.PrjNr = "99999999" Then
                            Dim intStdPrjIndex = objProjektPositionSelected.StdPrjIndex
                            Dim objProjektStd As DataObjects.DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc As DataObjects.DataObjectProjektStandard) fc.StdPrjIndex = intStdPrjIndex)
                            If IsNothing(objProjektStd) = False Then
                                ' A negative LohnartSelectedIndex means no wage type is assigned
                                ' yet, so the dialog is not opened.
                                If objProjektStd.LohnartSelectedIndex < 0 Then
                                    MessageBox.Show("Standardprojekt: " & objProjektStd.Bezeichnung & " wurde (noch) keine Lohnart zugeordnet." & ControlChars.CrLf & "(siehe Menüpunkt: Projekt - Standardprojekten Lohnarten zuordnen.", "Stunden auf Standardprojekt verbuchen...", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                                Dim strLANummer As String = objProjektStd.Lohnarten(objProjektStd.LohnartSelectedIndex).Nummer
                                Dim objLohnart As DataObjects.DataObjectLohnart = objProjektPositionSelected.StdLohnart.Find(Function(fc As DataObjects.DataObjectLohnart) fc.Nummer = strLANummer)
                                ' The grid is bound to a list from GetNewLohnartenInstance,
                                ' filtered to the one wage-type number, rather than to the row's
                                ' StdLohnart.
                                Dim objLohnartenList As List(Of DataObjects.DataObjectLohnart) = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(False, False)
                                Dim objLohnartStd As DataObjects.DataObjectLohnart = objLohnartenList.Find(Function(fc As DataObjects.DataObjectLohnart) fc.Nummer = strLANummer)
                                If IsNothing(objLohnartStd) = False Then
                                    If IsNothing(objLohnart) = False Then
                                        objLohnartStd.Stunden = objLohnart.Stunden
                                    Else
                                        objLohnartStd.Stunden = 0.0
                                    End If
                                End If
                                objFrm.radgrdArbeitszeitenMitarbeiter.ItemsSource = objLohnartenList.FindAll(Function(fc As DataObjects.DataObjectLohnart) fc.Nummer = strLANummer)
                            End If
                        Else
                            ' Ordinary project rows get copies built with New, so edits in the
                            ' grid change these copies and not the row's StdLohnart objects.
                            Dim objLAList As New List(Of DataObjects.DataObjectLohnart)
                            For Each objLA As DataObjects.DataObjectLohnart In objProjektPositionSelected.StdLohnart
                                objLAList.Add(New DataObjects.DataObjectLohnart With {.Bezeichnung = objLA.Bezeichnung, .Nummer = objLA.Nummer, .RecordNr = objLA.RecordNr, .Reihenfolge = objLA.Reihenfolge, .Stunden = objLA.Stunden})
                            Next
                            objFrm.radgrdArbeitszeitenMitarbeiter.ItemsSource = objLAList
                            objFrm.radgrdArbeitszeitenMitarbeiter.IsReadOnly = IIf(bolExistLohnartImport = True, True, False)
                            objFrm.radbtnOK.IsEnabled = IIf(bolExistLohnartImport = True, False, True)
                        End If
                    Else
                        Exit Sub
                    End If

                    ' On the standard project the dialog is fixed to the single employee;
                    ' elsewhere the 'all' option is offered only when the project list has more
                    ' than one row.
                    If objProjekt.PrjNr = "99999999" Then
                        objFrm.radArbStdMitarbeiter.IsChecked = True
                        objFrm.radArbStdAlle.IsEnabled = False
                    Else
                        objFrm.radArbStdAlle.IsEnabled = IIf(DirectCast(DirectCast(radlstProjekt, ItemsControl).ItemsSource, List(Of DataObjects.DataObjectProjektPosition)).Count > 1, True, False)
                    End If
                    objFrm.ShowDialog()

                End If
                DirectCast(radlstProjekt, ItemsControl).Items.Refresh()

            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the trimmed notes text to the first project in AppSettings.Projekte with this number
    ''' and then stops; Reparatur is not compared.
    ''' </summary>
    Private Sub SetDataNotizen()

        Try
            Dim strProjektzuordnung As String = CStr(Me.Tag)
            For Each objProjekt As DataObjects.DataObjectProjekt In AppSettings.Projekte
                If objProjekt.PrjNr = strProjektzuordnung Then
                    objProjekt.Notizen = Me.txtNotizen.Text.Trim
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Sets every maximized tile in the main window that hosts a WinPlanerProjekt back to
    ''' minimized. The tab handler calls this for the notes, weather and other tabs, so the pictures
    ''' tab is the only tab that leaves a tile maximized.
    ''' </summary>
    Private Sub MinimizeTileViewItems()

        Try
            Dim objMainWindow As Main = CType(My.Application.MainWindow, Main)

            For Each objTileViewItem As Telerik.Windows.Controls.RadTileViewItem In objMainWindow.radtivProjekte.Items
                If TypeOf DirectCast(objTileViewItem, Telerik.Windows.Controls.RadTileViewItem).Content Is WinPlanerProjekt Then
                    Dim objControl As WinPlanerProjekt = DirectCast(DirectCast(objTileViewItem, Telerik.Windows.Controls.RadTileViewItem).Content, WinPlanerProjekt)
                    If objTileViewItem.TileState = Telerik.Windows.Controls.TileViewItemState.Maximized Then
                        objTileViewItem.TileState = Telerik.Windows.Controls.TileViewItemState.Minimized
                    End If
                End If
            Next

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub LoadBilder(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean)

        Try
            ' The cursor is reset in Finally, so neither an exception nor the early exit for a
            ' missing customer number leaves the wait cursor in place.
            Me.Cursor = Cursors.Wait
            Dim strPathDokuRoot As String = AppSettings.VelvelorDokuPath
            Me.radlstBilder.Items.Clear()
            Me.txtFileZusatzInfo.Text = String.Empty

            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = pstrPrjNr And fc.Reparatur = pbolReparatur)
            ' Without a customer number no path can be built, so a single placeholder without a
            ' Tag is shown; the selection handler ignores entries without a Tag.
            If String.IsNullOrEmpty(objProjekt.KundenNr) Then
                Me.radlstBilder.Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = "keine Bilder"})
                Exit Sub
            End If
            Dim strKNummer As String = objProjekt.KundenNr

            Select Case True
                ' The subfolder is appended to the root without a separator, so the root value has
                ' to end with a backslash for the path to be valid.
                Case strKNummer.Trim.StartsWith("K")
                    strPathDokuRoot &= "Kunden\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case strKNummer.Trim.StartsWith("I")
                    strPathDokuRoot &= "Interessenten\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case strKNummer.Trim.StartsWith("M")
                    strPathDokuRoot &= "Manuell\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case Else
                    strPathDokuRoot &= "Kunden\"
            End Select

            ' IIf adds a backslash only when the previous part lacks one; all four cases above
            ' already end with one, so the customer number follows directly.
            strPathDokuRoot &= IIf(strPathDokuRoot.EndsWith("\"), "", "\") & strKNummer & "\" & IIf(pbolReparatur, "Reparatur", "Projekt") & "\" & pstrPrjNr & "\Bilder"
            ' The files returned are filtered again below against the uppercased extension, so
            ' only entries of Settings._ImageExtensions that are uppercase and include the dot can
            ' match.
            Dim lstFiles As List(Of System.IO.FileInfo) = ScanDirectories.StartScan(strPathDokuRoot, Settings._ImageExtensions)
            Dim lstDirectoryNamen As New List(Of String)
            Dim intCountImages As Integer = 0

            For Each fleInfo As System.IO.FileInfo In lstFiles

                If Array.IndexOf(Settings._ImageExtensions, fleInfo.Extension.ToUpper) >= 0 Then

                    intCountImages += 1

                    ' lstDirectoryNamen and radlstBilder.Items are filled in the same order and
                    ' Items starts empty, so a folder's index in the name list is also the index
                    ' of its list entry. TabIndex serves as that entry's image counter, starting
                    ' at 1 for the first file.
                    Dim intIndex As Integer = lstDirectoryNamen.IndexOf(fleInfo.DirectoryName)
                    If intIndex < 0 Then
                        lstDirectoryNamen.Add(fleInfo.DirectoryName)
                        Dim strDirectoryName As String = fleInfo.Directory.Name
                        ' Tag holds the full folder path for DisplayBilder; Content starts as the
                        ' folder's own name and later gets the count appended.
                        Me.radlstBilder.Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = strDirectoryName, .Tag = fleInfo.DirectoryName, .TabIndex = 1})
                    Else
                        Dim objRadListBoxItem As Telerik.Windows.Controls.RadListBoxItem = DirectCast(Me.radlstBilder.Items(intIndex), Telerik.Windows.Controls.RadListBoxItem)
                        objRadListBoxItem.TabIndex += 1
                    End If

                End If

            Next

            If intCountImages = 0 Then
                Me.radlstBilder.Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = "keine Bilder"})
            Else
                ' Each label gets its count: 1 gives ' (1 Bild)', 3 gives ' (3 Bilder)'.
                For Each objRadListBoxItem As Telerik.Windows.Controls.RadListBoxItem In Me.radlstBilder.Items
                    If objRadListBoxItem.TabIndex = 1 Then
                        objRadListBoxItem.Content &= " (" & objRadListBoxItem.TabIndex.ToString & " Bild)"
                    Else
                        objRadListBoxItem.Content &= " (" & objRadListBoxItem.TabIndex.ToString & " Bilder)"
                    End If
                    If Not String.IsNullOrEmpty(CStr(objRadListBoxItem.Content)) Then
                        If DirectCast(objRadListBoxItem.Content, String).Contains(AppSettings.SelectedDate.ToString("dd.MM.yy")) Then
                            radlstBilder.SelectedItem = objRadListBoxItem
                        End If
                    End If
                Next
            End If
            ' The 'Alle' entry is inserted at index 0 with the scan root as its Tag; the selection
            ' handler treats index 0 as the recursive view.
            Me.radlstBilder.Items.Insert(0, New Telerik.Windows.Controls.RadListBoxItem With {.Content = "Alle (" & intCountImages.ToString & " Bilder)", .TabIndex = 0, .Tag = strPathDokuRoot})

            ' The selection is cleared and chosen again now that 'Alle' is in place: the first
            ' entry whose label contains the selected date as dd.MM.yy wins, which matches the
            ' folders ImportBilder names after that date, and strPathDokuRoot is switched to that
            ' folder. With no match, 'Alle' is selected.
            radlstBilder.SelectedItem = Nothing
            For Each objRadListBoxItem As Telerik.Windows.Controls.RadListBoxItem In Me.radlstBilder.Items
                If Not String.IsNullOrEmpty(CStr(objRadListBoxItem.Content)) Then
                    If DirectCast(objRadListBoxItem.Content, String).Contains(AppSettings.SelectedDate.ToString("dd.MM.yy")) Then
                        radlstBilder.SelectedItem = objRadListBoxItem
                        strPathDokuRoot = CStr(objRadListBoxItem.Tag)
                        Exit For
                    End If
                End If
            Next

            If IsNothing(radlstBilder.SelectedItem) Then
                radlstBilder.SelectedIndex = 0
            End If

            ' Removing and then adding the handler keeps exactly one subscription however often
            ' LoadBilder runs.
            RemoveHandler radlstBilder.SelectionChanged, AddressOf Event_radlstBilder_SelectionChanged
            AddHandler radlstBilder.SelectionChanged, AddressOf Event_radlstBilder_SelectionChanged

            ' Always scans recursively here, whether the path is the root or the date folder
            ' chosen above.
            DisplayBilder(strPathDokuRoot, True)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads the image files under strPath, either recursively or from the folder alone, into Image
    ''' controls and gives them to the pager. Files whose uppercased extension is not in
    ''' Settings._ImageExtensions are skipped, and a file that fails to load is dropped without a
    ''' message so the others still show.
    ''' </summary>
    Private Sub DisplayBilder(ByVal strPath As String, pbolScanSubDirectories As Boolean)

        Me.Cursor = Cursors.Wait
        Dim lstFiles As New List(Of System.IO.FileInfo)
        Dim objBitmapImage As BitmapImage

        Try
            If pbolScanSubDirectories = True Then
                lstFiles = ScanDirectories.StartScan(strPath, Settings._ImageExtensions)
            Else
                'lstFiles muss erst noch zusammengestellt werden
                For Each strFileName As String In Directory.GetFiles(strPath)
                    Dim objFileInfo As FileInfo = New FileInfo(strFileName)
                    lstFiles.Add(objFileInfo)
                Next
            End If

            Dim lstImage As New List(Of Image)
            Dim objImage As System.Windows.Controls.Image
            For Each fleInfo As System.IO.FileInfo In lstFiles
                If Array.IndexOf(Settings._ImageExtensions, fleInfo.Extension.ToUpper) >= 0 Then
                    objImage = New Image
                    With objImage
                        Try
                            Dim objUri As New Uri(fleInfo.FullName)
                            objBitmapImage = New BitmapImage
                            With objBitmapImage
                                .BeginInit()
                                ' DecodePixelWidth decodes each picture at 500 pixels wide, which
                                ' keeps memory low for large photos; with OnLoad the whole file is
                                ' read during EndInit and then released, which lets DeleteBilder
                                ' delete a displayed file.
                                .DecodePixelWidth = 500
                                .CacheOption = BitmapCacheOption.OnLoad
                                .UriSource = objUri
                                .EndInit()
                            End With
                            'Aufruf des BitmapImane-Objekts mit der URI im Konstruktor gelingt gelegentlich nicht und erzeugt bei Zugriff auf Image1.Source.PixelWidth 
                            '=> Systemabsturz -> Hex Code 8000FFFF
                            If objBitmapImage.PixelWidth <= 1 Then
                                ' An image that triggers this warning is still added to the list.
                                Common.VB.Classes.Logging.Logger.WriteEntry("WinPlanerProjekt.DisplayBilder: Erzeugen der Bitmap " & fleInfo.FullName & " fehlgeschlagen!", TraceEventType.Warning, "")
                            End If
                            .Stretch = Stretch.Uniform
                            .Source = objBitmapImage
                            lstImage.Add(objImage)
                        Catch ex As Exception

                        End Try

                    End With

                End If
            Next

            ' The pager is disabled for an empty list and shows at most five numeric buttons: 8
            ' images give 5 buttons, 3 give 3, and 0 give 0.
            With raddpgBilder
                .Source = lstImage
                If lstImage.Count = 0 Then
                    .IsEnabled = False
                Else
                    .IsEnabled = True
                End If
                If lstImage.Count > 5 Then
                    .NumericButtonCount = 5
                Else
                    .NumericButtonCount = lstImage.Count
                End If
            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Leaves the pictures view: the tile whose control carries this project number is minimized
    ''' and its project tab selected. Tiles are matched on the number only, and every tile's content
    ''' is cast to WinPlanerProjekt.
    ''' </summary>
    Private Sub Event_btnBilderExit_Click(sender As Object, e As RoutedEventArgs) Handles btnBilderExit.Click
        Try
            Dim strPrjNr As String = CStr(Me.Tag)
            Dim objMainWindow As Main = CType(My.Application.MainWindow, Main)

            For Each objTileViewItem As Telerik.Windows.Controls.RadTileViewItem In objMainWindow.radtivProjekte.Items
                Dim objControl As WinPlanerProjekt = DirectCast(DirectCast(objTileViewItem, Telerik.Windows.Controls.RadTileViewItem).Content, WinPlanerProjekt)
                If objControl.Tag = strPrjNr Then
                    objTileViewItem.TileState = Telerik.Windows.Controls.TileViewItemState.Minimized
                    objControl.radtabitmProjektPro.IsSelected = True
                    Exit Sub
                End If
            Next

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_btnBilderZuordnen_Click(sender As Object, e As RoutedEventArgs) Handles btnBilderZuordnen.Click
        Try
            ' The import and the list reload run in ImportBilder; errors that escape it are shown
            ' here.
            ImportBilder()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_btnBilderLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnBilderLöschen.Click

        Try
            DeleteBilder()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the picture on the current pager page. The page index is used directly as an index
    ''' into the pager's source list, so each page is taken to hold one image. After confirmation
    ''' the image leaves the list, its file is deleted through the path in the BitmapImage's
    ''' UriSource, and LoadBilder rebuilds the folders and counts.
    ''' </summary>
    Private Sub DeleteBilder()

        Dim objImage As Image

        Try

            Dim intPageIndex As Integer
            intPageIndex = Me.raddpgBilder.PageIndex
            Dim lstImage As List(Of Image) = CType(Me.raddpgBilder.Source, List(Of Image))

            If lstImage.Count = 0 Then
                Exit Sub
            End If

            If intPageIndex >= 0 Then

                ' intPageIndex is zero or more at this point, so it indexes the list directly.
                objImage = lstImage(intPageIndex)

                If MessageBox.Show("Dieses Bild löschen?", "Bild aus Projekt: " & Me.Tag & " löschen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) <> MessageBoxResult.Yes Then
                    Exit Sub
                End If

                lstImage.Remove(objImage)
                ' The source is set to Nothing first because assigning the same list instance
                ' again would not make the pager read it anew.
                Me.raddpgBilder.Source = Nothing
                Me.raddpgBilder.Source = lstImage

                ' objImage is still referenced after leaving the list, so its source path can be
                ' read here; the OnLoad cache in DisplayBilder means the file is not held open
                ' when it is deleted.
                Dim uri As String = CType(objImage.Source, BitmapImage).UriSource.LocalPath
                If File.Exists(uri) = True Then
                    File.Delete(uri)
                End If
                LoadBilder(CStr(Me.Tag), Me.Reparatur)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Copies picture files chosen by the user into a folder named after the selected date
    ''' (dd.MM.yy) below the project's Bilder folder, built with the same customer-number rules as
    ''' LoadBilder. The folder is created when it is missing; if that fails, a message is shown and
    ''' nothing is copied. Files whose name already exists in the target are skipped rather than
    ''' overwritten, and the list is reloaded afterwards.
    ''' </summary>
    Private Sub ImportBilder()

        Try

            Dim strPrjNr As String = CStr(Me.Tag)
            Dim strKNummer As String = ""
            Dim strPathDokuRoot As String = AppSettings.VelvelorDokuPath
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strPrjNr And fc.Reparatur = Me.Reparatur)

            If String.IsNullOrEmpty(objProjekt.KundenNr) Then
                MessageBox.Show("Für die Zuordnung von Bildern ist eine Kundenummer erforderlich", "Bilder importieren...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            strKNummer = objProjekt.KundenNr
            Select Case True
                Case strKNummer.Trim.StartsWith("K")
                    strPathDokuRoot &= "Kunden\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case strKNummer.Trim.StartsWith("I")
                    strPathDokuRoot &= "Interessenten\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case strKNummer.Trim.StartsWith("M")
                    strPathDokuRoot &= "Manuell\"
                    strKNummer = strKNummer.Trim.Substring(1)
                Case Else
                    strPathDokuRoot &= "Kunden\"
            End Select

            ' Example: customer 'I77', a repair, project 'P1' gives
            ' <root>Interessenten\77\Reparatur\P1\Bilder\ followed by the date text.
            strPathDokuRoot &= IIf(strPathDokuRoot.EndsWith("\"), "", "\") & strKNummer & IIf(Me.Reparatur = True, "\Reparatur", "\Projekt") & "\" & strPrjNr & "\Bilder\"
            strPathDokuRoot &= AppSettings.SelectedDate.ToString("dd.MM.yy")
            If Directory.Exists(strPathDokuRoot) = False Then
                Try
                    Directory.CreateDirectory(strPathDokuRoot)
                Catch ex As Exception
                    MessageBox.Show("Das Verzeichnis: '" & strPathDokuRoot & "' konnte nicht angelegt werden. Bitte wenden Sie sich an ihren System-Administrator.", "Bilder importieren...", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End Try
            End If

            'ab WPF gibt es OpenFileDialog absofort in der namespace Microsoft.Win32 (in Windows.Forms gibt es das Objekt auch noch)
            Dim dlg As OpenFileDialog
            dlg = New OpenFileDialog()
            dlg.Multiselect = True
            dlg.Title = "Auswahl Bilder..."
            dlg.Filter = "Bilddateien (*.jpg, *.png, *.bmp)|*.jpg;*.png;*.bmp"

            Dim strFiles As String()
            Dim strSafeFiles As String()
            If dlg.ShowDialog() = True Then
                strFiles = dlg.FileNames
                ' SafeFileNames holds the bare names in the same order as FileNames, so index
                ' iLoop pairs each source path with its target name.
                strSafeFiles = dlg.SafeFileNames
            Else
                Exit Sub
            End If

            If strFiles.Length = 0 Then
                Exit Sub
            End If

            Me.Cursor = Cursors.Wait

            For iLoop As Integer = 0 To strFiles.Count - 1
                ' The backslash check runs again for each file, and the folder name built above
                ' never ends with one, so a separator is always inserted before the file name.
                If File.Exists(strPathDokuRoot & IIf(strPathDokuRoot.EndsWith("\"), "", "\") & strSafeFiles(iLoop)) = False Then
                    File.Copy(strFiles(iLoop), strPathDokuRoot & IIf(strPathDokuRoot.EndsWith("\"), "", "\") & strSafeFiles(iLoop))
                End If
            Next

            LoadBilder(strPrjNr, Me.Reparatur)

            Me.Cursor = Nothing

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the images of the chosen folder entry. Index 0 is the 'Alle' entry and is scanned
    ''' recursively; every other entry shows only the files of its own folder. Entries without a
    ''' Tag, such as the 'keine Bilder' placeholder, do nothing.
    ''' </summary>
    Private Sub Event_radlstBilder_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Try
            If e.AddedItems.Count > 0 Then
                Dim bolShowSubDirectories As Boolean = False
                If radlstBilder.SelectedIndex = 0 Then
                    bolShowSubDirectories = True
                End If
                If Not IsNothing(DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadListBoxItem).Tag) Then
                    Dim strPath As String = CStr(DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadListBoxItem).Tag)
                    DisplayBilder(strPath, bolShowSubDirectories)
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' For the image on the new page, looks up its sidecar info file and its voice note. strFile is
    ''' the uppercased source path, so every comparison made with it ignores case in effect, and the
    ''' names built from it are uppercase too, which Windows file paths accept.
    ''' </summary>
    Private Sub Event_raddpgBilder_PageIndexChanged(sender As Object, e As Telerik.Windows.Controls.PageIndexChangedEventArgs) Handles raddpgBilder.PageIndexChanged

        Try
            If e.NewPageIndex >= 0 Then
                If Not IsNothing(raddpgBilder.Source) Then
                    Dim lstImage As List(Of Image) = CType(Me.raddpgBilder.Source, List(Of Image))
                    If CType(Me.raddpgBilder.Source, List(Of Image)).Count > 0 Then
                        Dim strFile As String = CType(lstImage(e.NewPageIndex).Source, BitmapImage).UriSource.OriginalString.ToUpper
                        'Suche, ob es Zusatzinformationen gibt!
                        For Each strExt As String In Settings._ImageExtensions
                            If strFile.ToUpper.EndsWith(strExt) Then
                                ' The sidecar file has the image name with its extension replaced
                                ' by .PHOAPP: 'C:\A\BILDER\X.JPG' gives 'C:\A\BILDER\X.PHOAPP'.
                                Dim strFileZusatzInfo As String = strFile.Substring(0, strFile.Length - strExt.Length) & ".PHOAPP"
                                If File.Exists(strFileZusatzInfo) Then
                                    Try
                                        Using objReader As New StreamReader(strFileZusatzInfo)
                                            Dim strInfoText As String = objReader.ReadToEnd
                                            txtFileZusatzInfo.Text = strInfoText.Trim
                                            ' Tag keeps the sidecar path so that the info box's
                                            ' LostFocus knows where to write; after a read error
                                            ' Tag is cleared and edits are not saved.
                                            txtFileZusatzInfo.Tag = strFileZusatzInfo
                                        End Using
                                    Catch ex As Exception
                                        txtFileZusatzInfo.Text = String.Empty
                                        txtFileZusatzInfo.Tag = Nothing
                                        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                                    End Try
                                    Exit For
                                Else
                                    txtFileZusatzInfo.Text = String.Empty
                                    ' When there is no sidecar yet, Tag still receives its path,
                                    ' so text typed into the box creates the file on LostFocus.
                                    txtFileZusatzInfo.Tag = strFileZusatzInfo
                                End If
                            End If
                        Next

                        ' The status is reset to 'no voice note' first and changes only when a
                        ' matching file is found.
                        SetStatusSprachNotiz(False, Nothing, False)
                        Dim strPath As String = strFile
                        If strPath.Contains("\BILDER\") Then
                            ' Voice notes sit in a parallel folder: '\BILDER\' becomes
                            ' '\SPRACHNOTIZEN\' and the extension is dropped, then each extension
                            ' in Settings._SprachnotizenExtensions is tried in order and the first
                            ' file that exists is used. Example: ...\BILDER\X.JPG is checked as
                            ' ...\SPRACHNOTIZEN\X plus each extension.
                            strPath = strPath.Replace("\BILDER\", "\SPRACHNOTIZEN\")
                            strPath = strPath.Substring(0, strPath.LastIndexOf("."))
                            For Each strExt As String In Settings._SprachnotizenExtensions
                                Dim strFileSprachnotiz As String = strPath & strExt
                                If File.Exists(strFileSprachnotiz) Then
                                    SetStatusSprachNotiz(True, strFileSprachnotiz, False)
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the status text and the play and stop menu items. The text always starts with the
    ''' 1-based page number; page index 0 gives '1. Bild: '. Without a note both items are hidden.
    ''' With a file path and pbolStop False, Play is shown with the path in its Tag and Stop is
    ''' hidden. Without a path only Stop changes: shown while playing, hidden when pbolStop is True.
    ''' A path together with pbolStop True changes nothing beyond the text prefix.
    ''' </summary>
    Private Sub SetStatusSprachNotiz(ByVal pbolExist As Boolean, Optional ByVal pstrFileSprachnotiz As String = Nothing, Optional pbolStop As Boolean = False)
        Try
            Dim intIndex As Integer = raddpgBilder.PageIndex
            txbSprachnotiz.Text = CStr(intIndex + 1) & ". Bild: "
            If pbolExist Then
                If Not IsNothing(pstrFileSprachnotiz) And pbolStop = False Then
                    txbSprachnotiz.Text &= "mit Sprachnotiz"
                    radmnuitmSprachnotizPlay.Visibility = Visibility.Visible
                    radmnuitmSprachnotizStop.Visibility = Visibility.Collapsed
                    radmnuitmSprachnotizPlay.Tag = pstrFileSprachnotiz
                ElseIf IsNothing(pstrFileSprachnotiz) Then
                    radmnuitmSprachnotizStop.Visibility = IIf(pbolStop = True, Visibility.Collapsed, Visibility.Visible)
                End If
            Else
                txbSprachnotiz.Text &= "keine Sprachnotiz"
                radmnuitmSprachnotizPlay.Visibility = Visibility.Collapsed
                radmnuitmSprachnotizStop.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the index shown before the user picks, so DropDownClosed can roll back to it.
    ''' </summary>
    Private Sub Event_radcboProjektAuswahlStandard_DropDownOpened(sender As Object, e As EventArgs)

        Try
            If TypeOf sender Is RadComboBox Then
                _intRestoreIndex = DirectCast(sender, RadComboBox).SelectedIndex
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the standard project chosen for a row. On a change, hours already entered move to
    ''' the new standard project's wage type when the row has an entry with that number; otherwise
    ''' they are cleared. For employees, the choice is refused and the old index restored when
    ''' another of the employee's standard-project rows uses the same wage type and the hours on
    ''' them add up to more than zero. A choice invalid for the position type falls back to index
    ''' 1000 or 1004. Finally the list refreshes and the project is saved.
    ''' </summary>
    Private Sub Event_radcboProjektAuswahlStandard_DropDownClosed(sender As Object, e As EventArgs)

        Try
            Dim objCombobox As RadComboBox = DirectCast(sender, RadComboBox)
            If TypeOf objCombobox.DataContext Is DataObjects.DataObjectProjektPosition Then

                Dim objProjektPosition As DataObjects.DataObjectProjektPosition = DirectCast(objCombobox.DataContext, DataObjects.DataObjectProjektPosition)
                Dim objProjektStd As DataObjects.DataObjectProjektStandard = DirectCast(objCombobox.SelectedItem, DataObjects.DataObjectProjektStandard)

                ' Picking the Standardprojekt the row already has counts as no change, so the
                ' hours stay as they are. On a change they are cleared at the check below unless
                ' they were carried over.
                Dim bolProjektWechsel As Boolean = IIf(objProjektPosition.StdPrjIndex = objProjektStd.StdPrjIndex, False, True)
                Dim bolLohnartAvailable As Boolean = False

                If bolProjektWechsel = True Then
                    ' Example: a row with 4 hours is switched to a standard project whose wage
                    ' type is '200'; the StdLohnart entry '200' gets 4, every other entry 0, and
                    ' Stunden stays 4. If no entry has '200', all entries are set to 0 and Stunden
                    ' is cleared below.
                    If objProjektPosition.Stunden > 0 Then
                        'wenn bereits für aktuelles Projekt Stunden erfasst wurden werden diese mit in das neue Projekt mit übernommen, sofern für
                        'neu zugeordnete Projekt der Einträg in StdLohnart existiert 
                        For Each objLA As DataObjects.DataObjectLohnart In objProjektPosition.StdLohnart
                            If objLA.Nummer = objProjektStd.LA_Nummer Then
                                objLA.Stunden = objProjektPosition.Stunden
                                bolLohnartAvailable = True
                            Else
                                objLA.Stunden = 0.0
                            End If
                        Next
                    End If
                End If

                If bolProjektWechsel = True And bolLohnartAvailable = False Then
                    objProjektPosition.Stunden = 0
                End If

                If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                    Dim strLANummer As String = objProjektStd.LA_Nummer
                    If strLANummer <> String.Empty Then

                        ' The employee's other rows are found among the rows of the standard
                        ' project (PrjNr 99999999) that have the same Nummer; with only one row
                        ' there is nothing to compare.
                        Dim Projekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = "99999999")
                        If IsNothing(Projekt) = False Then
                            Dim LagerPosList As List(Of DataObjects.DataObjectProjektPosition) = Projekt.ItemsSource.FindAll(Function(fc As DataObjects.DataObjectProjektPosition) fc.Nummer = objProjektPosition.Nummer)
                            If LagerPosList.Count > 1 Then
                                '...ggf. gibt es noch weitere STD-Projekt-Zuordnungen...
                                Dim dblStundegesamt As Double = objProjektPosition.Stunden

                                ' The sum starts with this row's hours and grows with each other
                                ' row whose standard project uses the same wage type, so the check
                                ' fires as soon as such rows together hold any hours. Example:
                                ' this row 0, another row 2 hours, same wage type gives 2 > 0, and
                                ' the choice is refused.
                                For Each objStdProjektPosition As DataObjects.DataObjectProjektPosition In LagerPosList
                                    'nur weitere Positionen prüfen und nicht die, die grade ersetzt wurde....
                                    If objStdProjektPosition.GUID <> objProjektPosition.GUID Then
                                        Dim intStdPrjIndex As Integer = objStdProjektPosition.StdPrjIndex
                                        Dim objStdPrjStandard As DataObjects.DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc As DataObjects.DataObjectProjektStandard) fc.StdPrjIndex = intStdPrjIndex)
                                        If IsNothing(objStdPrjStandard) = False Then
                                            If objStdPrjStandard.LA_Nummer = strLANummer Then
                                                dblStundegesamt += objStdProjektPosition.Stunden
                                                If dblStundegesamt > 0 Then
                                                    ' Rollback: the combo index returns to the value
                                                    ' saved on open and the method ends before
                                                    ' StdPrjIndex changes; hour moves made above stay on
                                                    ' the row.
                                                    objProjektPosition.ProjektStandardSelectedIndex = _intRestoreIndex
                                                    Me.radlstProjekt.Items.Refresh()
                                                    Dim strMsg As String = "Sie dürfen keine Zeiten auf Standardprojekte buchen deren Lohnart (für den gleichen Mitarbeiter) mehrfach genutzt wird." & ControlChars.NewLine
                                                    strMsg &= "(betrifft [" & objProjektStd.Bezeichnung & "] und [" & objStdPrjStandard.Bezeichnung & "])"
                                                    MessageBox.Show(strMsg, "prüfe Lohnarten der Standardprojekte...", MessageBoxButton.OK, MessageBoxImage.Information)
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If

                    End If

                End If

                ' Commits the choice: index, description from AppSettings and combo index are
                ' updated together so that the three stay consistent.
                objProjektPosition.StdPrjIndex = objProjektStd.StdPrjIndex
                objProjektPosition.StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(objProjektStd.StdPrjIndex, "", "")

                objProjektPosition.ProjektStandardSelectedIndex = DataObjects.DataObjectProjektStandard.GetSelectedIndexProjektStandard(objProjektStd.StdPrjIndex)
                If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                    ' When the chosen standard project is not valid for employees, the row falls
                    ' back to index 1000; the vehicle and machine branch below uses 1004. Both
                    ' update the same three fields as the commit above.
                    If objProjektStd.GültigMitarbeiter = False Then
                        'Auswahl ist hiermit nicht zulässig!
                        MessageBox.Show("Ungültige Auswahl: " & objProjektStd.Bezeichnung & ".", "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                        objProjektPosition.StdPrjIndex = 1000
                        objProjektPosition.StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, "", "")
                        objProjektPosition.ProjektStandardSelectedIndex = DataObjects.DataObjectProjektStandard.GetSelectedIndexProjektStandard(1000)
                    End If
                ElseIf objProjektPosition.Typ = Settings.PositionTyp.Fahrzeug Or objProjektPosition.Typ = Settings.PositionTyp.Maschine Then
                    If objProjektStd.GültigFahrzeugGerät = False Then
                        'Auswahl ist hiermit nicht zulässig!
                        MessageBox.Show("Ungültige Auswahl: " & objProjektStd.Bezeichnung & ".", "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                        objProjektPosition.StdPrjIndex = 1004
                        objProjektPosition.ProjektStandardSelectedIndex = DataObjects.DataObjectProjektStandard.GetSelectedIndexProjektStandard(1004)
                        objProjektPosition.StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(1004, "", "")
                    End If

                End If
                DirectCast(radlstProjekt, ItemsControl).Items.Refresh()

                ' Saved under the row's own project number with this control's Reparatur flag.
                PlanData.ProjektData.SetDataProjekt(objProjektPosition.PrjNr, Me.Reparatur, AppSettings.SelectedDate, Nothing, Nothing, True)

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_txtNotizen_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNotizen.GotFocus

        Try
            ' Records the day the notes belong to; the LostFocus handler saves to this day.
            _datNotizenChanged = AppSettings.SelectedDate
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the trimmed notes for the day captured on GotFocus, passing Nothing for the other two
    ''' info fields.
    ''' </summary>
    Private Sub Event_txtNotizenZusatzInfo_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtNotizen.LostFocus

        Try
            Dim strProjektZuordnung As String = CStr(Me.Tag)
            If sender Is txtNotizen Then
                PlanData.ProjektData.UpatePlanZusatzInfo(_datNotizenChanged, strProjektZuordnung, Nothing, txtNotizen.Text.Trim, Nothing)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the project's start time for the selected day; an empty time picker shows an error and
    ''' nothing is saved. The in-memory PrjStart is built from the selected date's year, month and
    ''' day with the picker's hours and minutes and zero seconds; for example, 07:30 gives the
    ''' selected day at 07:30:00.
    ''' </summary>
    Private Sub Event_raddtpPrjBeginn_LostFocus(sender As Object, e As RoutedEventArgs) Handles raddtpPrjBeginn.LostFocus

        Dim strProjektNummer As String = CStr(Me.Tag)

        Try
            If sender Is raddtpPrjBeginn Then
                If IsNothing(raddtpPrjBeginn.SelectedTime) Then
                    MessageBox.Show("Bitte tragen Sie eine gültige Uhrzeit ein!", "prüfe Projektstart...", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                PlanData.ProjektData.SetDataPrjStart(AppSettings.SelectedDate, strProjektNummer, Me.Reparatur, raddtpPrjBeginn.SelectedTime.Value)
                Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strProjektNummer And fc.Reparatur = Me.Reparatur)
                If IsNothing(objProjekt) = False Then
                    Dim datNewPrjStart As New Date(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), raddtpPrjBeginn.SelectedTime.Value.Hours, raddtpPrjBeginn.SelectedTime.Value.Minutes, 0)
                    objProjekt.PrjStart = datNewPrjStart
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Leaving the notes tab copies the text into the loaded project through SetDataNotizen; the
    ''' database save happens in the text box's own LostFocus.
    ''' </summary>
    Private Sub Event_radtabitmNotiz_LostFocus(sender As Object, e As RoutedEventArgs) Handles radtabitmNotiz.LostFocus

        Try
            Me.SetDataNotizen()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Plays the voice note whose path SetStatusSprachNotiz stored in the menu item's Tag; an item
    ''' without a Tag does nothing.
    ''' </summary>
    Private Sub Event_radmnuitmSprachnotizPlay_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmSprachnotizPlay.Click

        Try

            If TypeOf sender Is Telerik.Windows.Controls.RadMenuItem Then

                Dim strUri As String = CStr(DirectCast(sender, Telerik.Windows.Controls.RadMenuItem).Tag)
                If Not IsNothing(strUri) Then
                    MediaPlay(strUri)
                End If

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Plays a voice note through a new MediaPlayer. The old player's MediaEnded handler is removed
    ''' before that player is stopped and closed, so an old note ending cannot reset the status of
    ''' the new one. The player is wrapped in a VideoDrawing that becomes the control's background
    ''' brush; SetStatusSprachNotiz then shows the stop item, and MediaEnded hides it again.
    ''' </summary>
    Private Sub MediaPlay(ByVal pstrUri As String)

        Dim mediadrawing As VideoDrawing

        Try

            If Not IsNothing(Me._medSprachnotiz) Then
                RemoveHandler Me._medSprachnotiz.MediaEnded, AddressOf Event_MediaEnded
                Me._medSprachnotiz.Stop()
                Me._medSprachnotiz.Close()
            End If

            Me._medSprachnotiz = New MediaPlayer

            With Me._medSprachnotiz
                .Stop()
                ' Open takes an absolute URI, so the stored path must be a full file path.
                .Open(New Uri(pstrUri, UriKind.Absolute))

                mediadrawing = New VideoDrawing
                mediadrawing.Rect = New Rect(0, 0, 300, 200)
                mediadrawing.Player = Me._medSprachnotiz

                .Play()
                AddHandler Me._medSprachnotiz.MediaEnded, AddressOf Event_MediaEnded

                SetStatusSprachNotiz(True, Nothing, False)

                Dim db As New DrawingBrush(mediadrawing)
                Me.Background = db

            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Runs when playback finishes and hides the stop item, the same way the stop item's own click
    ''' does.
    ''' </summary>
    Private Sub Event_MediaEnded(sender As Object, e As EventArgs)
        Try
            SetStatusSprachNotiz(True, Nothing, True)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Stops playback and hides the stop item; the player is kept until the next MediaPlay replaces
    ''' it.
    ''' </summary>
    Private Sub Event_radmnuitmSprachnotizStop_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmSprachnotizStop.Click

        Try
            Me._medSprachnotiz.Stop()
            SetStatusSprachNotiz(True, Nothing, True)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radgrdcolStdSum_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub Event_txtFileZusatzInfo_GotFocus(sender As Object, e As RoutedEventArgs)

        If Not IsNothing(DirectCast(sender, System.Windows.Controls.TextBox).Text) Then
            ' Snapshot of the trimmed text used for the change check on LostFocus.
            _strZusatzText = DirectCast(sender, System.Windows.Controls.TextBox).Text.Trim
        End If

    End Sub

    ''' <summary>
    ''' Writes the info text to the sidecar path held in the box's Tag, but only when a path is set
    ''' and the trimmed text differs from the snapshot taken on focus; a failed write shows the
    ''' error text returned by WriteFile.
    ''' </summary>
    Private Sub Event_txtFileZusatzInfo_LostFocus(sender As Object, e As RoutedEventArgs)

        If Not IsNothing(DirectCast(sender, System.Windows.Controls.TextBox).Tag) Then
            If DirectCast(sender, System.Windows.Controls.TextBox).Text.Trim <> _strZusatzText Then
                Dim strError As String = ""
                If Not Me.WriteFile(pstrFileName:=CStr(DirectCast(sender, System.Windows.Controls.TextBox).Tag), pstrContent:=DirectCast(sender, System.Windows.Controls.TextBox).Text.Trim,
                                          pstrError:=strError) Then
                    MessageBox.Show("Die Zusatzinformation konnte nicht gespeichert werden: " & strError, "Zusatzinformation speichern...", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces a text file with pstrContent. An existing file is deleted first, then the content
    ''' is written with WriteLine, so the file ends with a line break that the trim on reading
    ''' removes again. On any exception the message goes to pstrError and False is returned.
    ''' </summary>
    Private Function WriteFile(ByVal pstrFileName As String, ByVal pstrContent As String, ByRef pstrError As String) As Boolean

        Try
            If File.Exists(pstrFileName) = True Then
                File.Delete(pstrFileName)
            End If

            Dim objStreamWriter As System.IO.StreamWriter = New StreamWriter(pstrFileName)
            objStreamWriter.WriteLine(pstrContent)
            objStreamWriter.Flush()
            objStreamWriter.Close()
            Return True

        Catch ex As Exception
            pstrError = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens Windows Explorer on the folder of the selected list entry, with the path in quotes so
    ''' that spaces in folder names stay one argument; for 'Alle' this is the root of the pictures
    ''' tree.
    ''' </summary>
    Private Sub Event_radmnuitmExplorer_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmExplorer.Click

        Try
            If Not IsNothing(radlstBilder.SelectedItem) Then
                Dim strPath As String = CStr(DirectCast(radlstBilder.SelectedItem, Telerik.Windows.Controls.RadListBoxItem).Tag)
                Process.Start("explorer", """" & strPath & """")
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try


    End Sub

    ''' <summary>
    ''' Stores the info board text on the loaded project (matched by number only) and saves it for
    ''' the selected day; the save runs even when no project matched.
    ''' </summary>
    Private Sub Event_txtInfotext_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtInfotext.LostFocus

        Dim strPrjNummer As String = CStr(Me.Tag)

        Try
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strPrjNummer)
            If IsNothing(objProjekt) = False Then
                objProjekt.ZusatzInfoboard = txtInfotext.Text.Trim
            End If

            PlanData.ProjektData.UpatePlanZusatzInfo(AppSettings.SelectedDate, strPrjNummer, Nothing, Nothing, txtInfotext.Text.Trim)


        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try


    End Sub

    ''' <summary>
    ''' Enables the copy-assignment item only for vehicle and machine rows and limits the calendar
    ''' to the range from the selected day to one month later. Without a selected row nothing
    ''' changes.
    ''' </summary>
    Private Sub radconmnuProjektMitarbeiterFahrzeugGeräte_Opening(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radconmnuProjektMitarbeiterFahrzeugGeräte.Opening

        If Not IsNothing(radlstProjekt.SelectedItem) Then

            Dim objProjektposition As DataObjects.DataObjectProjektPosition = DirectCast(radlstProjekt.SelectedItem, DataObjects.DataObjectProjektPosition)
            If objProjektposition.Typ = Settings.PositionTyp.Fahrzeug Or objProjektposition.Typ = Settings.PositionTyp.Maschine Then
                radmnuitmFZGerätZuordnen.IsEnabled = True
                With radcalFahrzeugPlanungBis
                    .DisplayDate = AppSettings.SelectedDate
                    .DisplayDateStart = AppSettings.SelectedDate
                    .DisplayDateEnd = DateAdd(DateInterval.Month, 1, AppSettings.SelectedDate)
                End With


            Else
                radmnuitmFZGerätZuordnen.IsEnabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Picking a date in the calendar closes the menu, asks for confirmation and copies the
    ''' selected vehicle or machine assignment forward up to that date.
    ''' </summary>
    Private Sub Event_radcalFahrzeugPlanungBis_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcalFahrzeugPlanungBis.SelectionChanged

        Try

            Me.radconmnuProjektMitarbeiterFahrzeugGeräte.IsOpen = False
            Dim strMsg As String = String.Empty

            If Not IsNothing(radlstProjekt.SelectedItem) Then
                Dim objProjektposition As DataObjects.DataObjectProjektPosition = DirectCast(radlstProjekt.SelectedItem, DataObjects.DataObjectProjektPosition)
                strMsg = "Zuordnung: "
                If objProjektposition.Typ = Settings.PositionTyp.Fahrzeug Then
                    strMsg = "Fahrzeug: "
                ElseIf objProjektposition.Typ = Settings.PositionTyp.Maschine Then
                    strMsg = "Gerät: "
                End If
                ' The message names the project, showing 'Standardprojekt' for PrjNr 99999999, and
                ' the chosen end date as dd.MM.yy.
                strMsg &= objProjektposition.Name & ControlChars.NewLine & " für Projekt: " & IIf(objProjektposition.PrjNr = "99999999", "Standardprojekt", objProjektposition.PrjNr) & " bis einschl. " & radcalFahrzeugPlanungBis.SelectedDate.Value.ToString("dd.MM.yy") & " zuordnen?"
                If MessageBox.Show(strMsg, "Zuordnung kopieren...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                    Me.CopyFahrzeugMaschine(radcalFahrzeugPlanungBis.SelectedDate.Value, objProjektposition.FM_Index, objProjektposition.StdPrjIndex)
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the assignment for the project with this number and Reparatur from the day after the
    ''' selected date up to and including pdatStichtagBis. Example: for selected day D and a pick of
    ''' D+5, the copy covers D+1 to D+5.
    ''' </summary>
    Private Sub CopyFahrzeugMaschine(ByVal pdatStichtagBis As Date, ByVal plngFM_Index As Long, ByVal plngStdPrjIndex As Long)

        Try
            Dim strPrjNr As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur
            Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strPrjNr And fc.Reparatur = bolReparatur)
            If Not IsNothing(objProjekt) Then
                Call PlanData.ProjektData.CopyFahrzeugMaschine(objProjekt, DateAdd(DateInterval.Day, 1, AppSettings.SelectedDate), pdatStichtagBis, plngFM_Index, plngStdPrjIndex)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radbtnClose_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' Reacts to tab changes. Pictures: warns when the project has no positions, switches every
    ''' other project tile back to its project tab, maximizes this tile and loads the pictures.
    ''' Notes: loads the stored notes for the selected day. Weather: shows the saved weather text
    ''' and, for today or later, the live forecast. Notes, weather and every other tab minimize all
    ''' maximized tiles.
    ''' </summary>
    Private Async Sub Event_radtabProjekt_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.RadSelectionChangedEventArgs) Handles radtabProjekt.SelectionChanged

        Try
            Dim objMainWindow As Main = CType(My.Application.MainWindow, Main)
            Dim strProjektzuordnung As String = CStr(Me.Tag)
            Dim bolReparatur As Boolean = Me.Reparatur

            If e.AddedItems.Count > 0 Then
                ' Marks the routed event handled so it is not processed again further up the
                ' element tree.
                e.Handled = True

                If DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadTabItem).Name = "radtabitmBilder" Then

                    If DirectCast(DirectCast(radlstProjekt, ItemsControl).ItemsSource, List(Of DataObjects.DataObjectProjektPosition)).Count = 0 Then
                        MessageBox.Show("Bitte ordnen Sie später dem Projekt noch Mitarbeiter, Fahrzeuge oder Geräte zu." & ControlChars.NewLine & "Dies ist erforderlich, damit das Projekt in der Tagesplanung angezeigt wird.", "Wichtiger Hinweis...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If

                    ' The other tiles go back to their project tab first; that selection runs
                    ' their own copy of this handler, whose last branch minimizes maximized tiles.
                    ' This tile is maximized only afterwards, so their minimizing cannot undo it.
                    For Each objTileViewItem As Telerik.Windows.Controls.RadTileViewItem In objMainWindow.radtivProjekte.Items
                        If TypeOf objTileViewItem.Content Is WinPlanerProjekt Then
                            Dim objControl As WinPlanerProjekt = DirectCast(objTileViewItem.Content, WinPlanerProjekt)
                            ' The condition skips this control (same number and Reparatur) and
                            ' controls already on their project tab.
                            If Not CBool(objControl.Tag = strProjektzuordnung And objControl.Reparatur = Me.Reparatur) AndAlso Not objControl.radtabitmProjektPro.IsSelected Then
                                objControl.radtabitmProjektPro.IsSelected = True
                            End If
                        End If
                    Next

                    For Each objTileViewItem As Telerik.Windows.Controls.RadTileViewItem In objMainWindow.radtivProjekte.Items
                        Dim objControl As WinPlanerProjekt = DirectCast(objTileViewItem.Content, WinPlanerProjekt)
                        If objControl.Tag = strProjektzuordnung And objControl.Reparatur = bolReparatur Then
                            objTileViewItem.TileState = Telerik.Windows.Controls.TileViewItemState.Maximized
                            Exit For
                        End If
                    Next

                    LoadBilder(strProjektzuordnung, bolReparatur)

                ElseIf DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadTabItem).Name = "radtabitmNotiz" Then

                    ' The notes come from the stored per-day info, not from the project object; an
                    ' empty result or a DBNull value leaves the box empty.
                    Dim dsZusatzInfo As System.Data.DataSet = PlanData.ProjektData.GetDataProjektePlanZusatzInfo(AppSettings.SelectedDate, strProjektzuordnung)
                    txtNotizen.Text = String.Empty
                    If dsZusatzInfo.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(dsZusatzInfo.Tables(0).Rows(0)("Notizen")) Then
                        txtNotizen.Text = CStr(dsZusatzInfo.Tables(0).Rows(0)("Notizen"))
                    End If
                    MinimizeTileViewItems()
                    txtNotizen.Focus()

                ElseIf DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadTabItem).Name = "radtabitmWetter" Then

                    Dim objProjekt As DataObjects.DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = strProjektzuordnung And fc.Reparatur = bolReparatur)
                    ' Without a postcode the forecast cannot be fetched, so the user is told and
                    ' sent back to the project tab.
                    If Not IsNothing(objProjekt) AndAlso String.IsNullOrEmpty(objProjekt.PLZ) Then
                        MessageBox.Show("Für das Projekt: " & objProjekt.PrjNr & " (" & objProjekt.Suchbegriff & ") wurde keine Postleitzahl hinterlegt. " & ControlChars.NewLine & "Diese ist für die Nutzung des Wetterdienstes erforderlich.", "Wetterbericht...", MessageBoxButton.OK, MessageBoxImage.Information)
                        radtabitmProjektPro.IsSelected = True
                    Else
                        Me.Cursor = Cursors.Wait
                        ' For past days only the saved weather text is shown. The rows for the
                        ' live forecast are collapsed to height 0; for later days they get their
                        ' heights from the XAML back.
                        If AppSettings.SelectedDate < Date.Today Then
                            rowHeaderAktWetter.Height = New GridLength(0)
                            rowAktWetter.Height = New GridLength(0)
                            rowHeaderGespeichertWetter.Height = New GridLength(50)
                        ElseIf Not IsNothing(objProjekt) Then
                            rowHeaderAktWetter.Height = New GridLength(37)
                            rowAktWetter.Height = GridLength.Auto
                            rowHeaderGespeichertWetter.Height = New GridLength(37)
                            ' The handler is Async Sub, so control returns to WPF while the
                            ' forecast loads; the wait cursor stays until the saved text below has
                            ' been read.
                            Dim lstWetterbericht As List(Of DataObjects.DataObjectWetterbericht) = Await AppSettings.Wetterbericht.GetWeatherAsync(objProjekt.PLZ, objProjekt.LKZ)
                            ' Nothing or an empty list counts as failure: the message explains the
                            ' postcode and country settings, worded by whether the project has a
                            ' country code, and the project tab is selected again.
                            If IsNothing(lstWetterbericht) OrElse lstWetterbericht.Count = 0 Then
                                MessageBox.Show("Der Wetterbericht für das Postleitzahlgebiet: " & objProjekt.PLZ & " konnte nicht ermittelt werden." & ControlChars.NewLine & ControlChars.NewLine &
                                                "Möglicherweise handelt es sich bei der PLZ um ein Postfach oder die PLZ passt nicht zur " & If(String.IsNullOrEmpty(objProjekt.LKZ), "Standard-", "") & "Ländereinstellung" & If(String.IsNullOrEmpty(objProjekt.LKZ), "", " des Projekts: """ & objProjekt.LKZ & """") & "." & ControlChars.NewLine & ControlChars.NewLine &
                                                "Bitte überprüfen Sie " & If(String.IsNullOrEmpty(objProjekt.LKZ), "die Standard-Ländereinstellung in Velvelor unter Firmendaten/Firmenadresse sowie ", "") & "die Ländereinstellung des Projekts im WinPlaner unter Projekt/Bearbeiten.", "Info Wetterbericht...", MessageBoxButton.OK, MessageBoxImage.Information)
                                radtabitmProjektPro.IsSelected = True
                            Else
                                radgrdWetter.ItemsSource = lstWetterbericht
                            End If
                            txbWettervorhersageAktuellInfotext.Text = "aktuelle Wettervorhersage für PLZ-Gebiet: " & objProjekt.PLZ
                        End If

                        ' The saved weather text is shown for every date; no row or a DBNull value
                        ' gives 'keine Informationen'.
                        Dim dsZusatzInfo As System.Data.DataSet = PlanData.ProjektData.GetDataProjektePlanZusatzInfo(AppSettings.SelectedDate, strProjektzuordnung)
                        If dsZusatzInfo.Tables(0).Rows.Count > 0 Then
                            If IsDBNull(dsZusatzInfo.Tables(0).Rows(0)("Wetter")) Then
                                txbWettervorhersageGespeichert.Text = "keine Informationen"
                            Else
                                txbWettervorhersageGespeichert.Text = CStr(dsZusatzInfo.Tables(0).Rows(0)("Wetter"))
                            End If
                        Else
                            txbWettervorhersageGespeichert.Text = "keine Informationen"
                        End If
                        Me.Cursor = Nothing
                    End If
                    MinimizeTileViewItems()

                Else
                    MinimizeTileViewItems()
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
