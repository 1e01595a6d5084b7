' Handles dragging rows out of the Telerik grids (projects, standard projects, employees, vehicles
' and machines) and dropping them onto a RadTileView, and fills the holiday grid for the chosen
' state and year. OnDragInitialize stores the row's DataContext in a Telerik payload under the key
' "DragData". It builds a text drag visual and records the dragged object and a source flag in
' fields and AppSettings. OnDrop reads the same key back and adds a project to
' AppSettings.Projekte unless that project number is already there. ListFeiertageBundeslandJahr
' reads both combo boxes, loads the holidays and shows the grid only when any were found.
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Data.PropertyGrid
Imports Telerik.Windows.Data
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports System.Windows
Imports SQL_DB_Interface

Partial Public Class Main
    Inherits System.Windows.Window


    '#########################################################################################################################################
    '#########################################################################################################################################
    '#########################################################################################################################################

#Region "Radgridviews Daten"

#Region "Drag/Drop Handling"

    'Bei diesen Proeprties Drag and drop Auswertung zum Knoten erzeugen

    Private Sub OnDragInitialize(sender As Object, args As Telerik.Windows.DragDrop.DragInitializeEventArgs)
        ' Any exception during drag setup, such as a failed cast, is shown through the error
        ' dialog and does not propagate to the drag framework.
        Try

            args.AllowedEffects = DragDropEffects.All

            'Der Telerik Payload wird als Clone eingesetzt (aus den Daten des Items, der Drag ausgelöst wurde)
            Dim payload As Telerik.Windows.DragDrop.Behaviors.IDragPayload = Telerik.Windows.DragDrop.DragDropPayloadManager.GeneratePayload(Nothing)
            ' The key "DragData" must match the one OnDrop passes to GetDataFromObject. The cast
            ' assumes OriginalSource is a FrameworkElement; if it is not, the Catch below handles
            ' it.
            payload.SetData("DragData", CType(args.OriginalSource, FrameworkElement).DataContext)

            ' Stays empty when the source is not a GridViewRow or its data is none of the types
            ' below, so the drag visual then shows no text.
            Dim strDragText As String = ""

            If TypeOf args.OriginalSource Is GridViewRow Then
                'Hier DoDragDrop in einer Gridview für die Projektdaten, Mitarbeiterdaten, u.a.

                Dim gvzrsd As GridViewRow = TryCast(args.OriginalSource, GridViewRow)
                ' Each branch sets the drag text, a source flag in AppSettings and the matching
                ' Drop field. In this code these flags are only ever set to True.
                If TypeOf gvzrsd.DataContext Is DataObjects.DataObjectProjekt Then
                    strDragText = CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.DataObjectProjekt).Suchbegriff
                    AppSettings.DragEventFromDataGridProjekt = True
                    ' OriginalSource is typed Object, so DataContext here is resolved by late
                    ' binding.
                    DropProjekt = args.OriginalSource.DataContext
                ElseIf TypeOf gvzrsd.DataContext Is DataObjects.DataObjectProjektStandard Then
                    strDragText = CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.DataObjectProjektStandard).Bezeichnung
                    AppSettings.DragEventFromDataGridProjekt = True
                    DropStandardProjekt = args.OriginalSource.DataContext
                ElseIf TypeOf gvzrsd.DataContext Is DataObjects.DataObjectMitarbeiter Then
                    'Falls Kolonnenansicht -> Mitarbeiter nicht als Drag&Drop zulassen
                    If IIf(radcboModus.SelectedItem Is radcboitmModusMitarbeiter, False, True) Then
                        ' If radcboKolonne has no selection, SelectedItem is Nothing and reading
                        ' Bezeichnung throws; the Catch reports it.
                        strDragText = "Kolonne: " & CType(radcboKolonne.SelectedItem, DataObjects.DataObjectKolonne).Bezeichnung
                    Else
                        ' Appends every selected employee, not just the dragged row. For example,
                        ' three selected rows give three Name1 lines, each ending in CRLF.
                        For Each itm In CType(radgrdMitarbeiter, RadGridView).SelectedItems
                            strDragText &= CType(itm, DataObjects.DataObjectMitarbeiter).Name1 & vbCrLf
                        Next
                    End If
                    AppSettings.DragEventFromDataGridMitarbeiter = True
                    DropMitarbeiter = args.OriginalSource.DataContext
                ElseIf TypeOf gvzrsd.DataContext Is DataObjects.DataObjectFahrzeugMaschine Then
                    'bei Fahrzeugen und Maschinen aus Performancegründen
                    Dim IListRadgrid As System.Collections.ObjectModel.ObservableCollection(Of Object)
                    ' The grid that raised the event decides which selection is listed. If sender
                    ' is neither grid, IListRadgrid stays Nothing and the text stays empty. The
                    ' cast requires SelectedItems to actually be an ObservableCollection(Of
                    ' Object).
                    If sender Is CType(radgrdFahrzeuge, RadGridView) Then
                        IListRadgrid = CType(CType(radgrdFahrzeuge, RadGridView).SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))
                    ElseIf sender Is CType(radgrdMaschinen, RadGridView) Then
                        IListRadgrid = CType(CType(radgrdMaschinen, RadGridView).SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))
                    End If
                    If Not IsNothing(IListRadgrid) Then
                        For Each itm In IListRadgrid
                            strDragText &= CType(itm, DataObjects.DataObjectFahrzeugMaschine).Bezeichnung & vbCrLf
                        Next
                    End If
                    AppSettings.DragEventFromDataGridFahrzeugMaschine = True
                    DropFahrzeugMaschine = args.OriginalSource.DataContext
                End If

            End If

            args.Data = payload

            ' The visual shows the text through the "TemplateDragObject" template. TryCast gives
            ' Nothing if that resource is not a DataTemplate, and the content is then shown
            ' without a template.
            args.DragVisual = New ContentControl() With {
                .Content = strDragText,
                .ContentTemplate = TryCast(LayoutRoot.Resources("TemplateDragObject"), DataTemplate)}

            args.AllowedEffects = DragDropEffects.All

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Keeps the arrow cursor for the whole drag whatever the drop effect. Setting Handled
    ''' suppresses the default feedback cursor.
    ''' </summary>
    Private Sub OnGiveFeedback(sender As Object, args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
        args.SetCursor([Input].Cursors.Arrow)
        args.Handled = True
    End Sub


    Sub OnDragCompleted(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragDropCompletedEventArgs)
    End Sub

    Private Sub OnDrop(sender As Object, args As Telerik.Windows.DragDrop.DragEventArgs)

        ' Returns the object that OnDragInitialize stored under "DragData".
        Dim dropData = Telerik.Windows.DragDrop.DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")

        ' Only drops on a RadTileView are handled. Employee and vehicle/machine data are ignored
        ' here.
        If TypeOf sender Is Telerik.Windows.Controls.RadTileView Then
            'Drop in einer RadTileView

            If TypeOf dropData Is DataObjects.DataObjectProjekt Then

                Dim rdd As DataObjects.DataObjectProjekt = CType(dropData, DataObjects.DataObjectProjekt)
                ' Duplicates are prevented by PrjNr: dropping a project whose number is already in
                ' AppSettings.Projekte does nothing. Otherwise the project is added with its own
                ' Reparatur flag.
                If IsNothing(AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = rdd.PrjNr)) Then
                    'Nur wenn noch nicht in der Collection ist einfügen
                    ProjektAddNew(True, rdd.PrjNr, rdd.Reparatur)
                End If
            ElseIf TypeOf dropData Is DataObjects.DataObjectProjektStandard Then
                'An dieser Stelle kann ein Standardprojekt nicht mehr draggen -> muss über das Standardprojekt Erzeugen mit 99999999 angelegt werden
                Dim rddStandard As DataObjects.DataObjectProjektStandard = CType(dropData, DataObjects.DataObjectProjektStandard)
                ' Whichever standard project is dropped, the same fixed number "99999999" is
                ' checked and added with Reparatur False, so repeated drops add at most one such
                ' entry.
                If IsNothing(AppSettings.Projekte.Find(Function(fc As DataObjects.DataObjectProjekt) fc.PrjNr = "99999999")) Then
                    ProjektAddNew(True, "99999999", False)
                End If

            End If

        End If

    End Sub

#End Region

    Private Sub ListFeiertageBundeslandJahr()
        Try
            'Nur wenn Bundesland oder Jahr gewählt ist
            Dim lstDatenFeiertage As New List(Of CommonPlanBZP.DataObjects.DataObjectFeiertag)

            Dim intBundesland As Integer = 0
            Dim intJahr As Integer = 0

            ' Both combos need a selection. Otherwise both integers stay 0, an empty list is bound
            ' and the grid is hidden.
            If Not IsNothing(radcboBundesland.SelectedItem) AndAlso Not IsNothing(radcboFeiertageJahr.SelectedItem) Then
                intBundesland = CType(radcboBundesland.SelectedValue, Integer)
                ' The year comes from the Tag of the selected RadComboBoxItem, not from its
                ' displayed content.
                intJahr = CType(CType(radcboFeiertageJahr.SelectedItem, RadComboBoxItem).Tag, Integer)
                ' Holidays load for any state value above 0, or for value 0 when the combo holds
                ' exactly one item. With two items and value 0, nothing loads and no message
                ' follows, because the check below needs intBundesland > 0.
                If intBundesland > 0 Or radcboBundesland.Items.Count = 1 Then
                    lstDatenFeiertage = CommonPlanBZP.Classes.FeiertageXML.GetDataFeiertage(AppSettings.FirmenAdresse.NKZ, intBundesland, intJahr)
                End If
            End If

            If Not IsNothing(radgrdFeiertage) Then
                ' The message appears only for a real state with an empty result. The dropdown is
                ' closed first, then the modal box is shown.
                If lstDatenFeiertage.Count = 0 And intBundesland > 0 Then
                    radcboBundesland.IsDropDownOpen = False
                    MessageBox.Show(Me, "Für das Bundesland: " + CType(radcboBundesland.SelectedItem, CommonPlanBZP.DataObjects.DataObjectBundesland).Bezeichnung + " sind für das Jahr: " + CType(radcboFeiertageJahr.SelectedItem, RadComboBoxItem).Content + " keine Feiertage hinterlegt." + vbNewLine + "Bitte wenden Sie sich an Fa. Muster Software und lassen Sie sich die Feiertage einspielen.", "prüfe Feiertage...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
                radgrdFeiertage.ItemsSource = lstDatenFeiertage
                ' An empty list collapses the grid, so a failed or skipped load leaves nothing
                ' visible.
                radgrdFeiertage.Visibility = If(lstDatenFeiertage.Count = 0, Visibility.Collapsed, Visibility.Visible)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


#End Region 'Radgridview Daten


#Region "Handling Dokumentables"

    Private Sub RadTileViewItem_TileStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)

    End Sub


#End Region

End Class
