' A WPF window that shows addresses as pins on a Telerik map and lets the user filter them by
' category (Rubrik) and search for an address. DisplayData is the entry point: it stores the
' address and category lists, refreshes the category selection view model, clears the information
' layer and rebuilds every pin. The shared filter state is _RubrikFilter, a copy of the view
' model's selected GUIDs that is refreshed on load, on list refresh and whenever the category
' expander collapses, after which DisplayData is rerun so pin visibility follows the new filter.
' The width of the left panel is kept in user settings between collapsing and expanding it.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Calendar
Imports Telerik.Windows.Controls.Map

Imports Classes
Imports ViewModels

Namespace Views

Partial Public Class KarteArbAufListWnd
    Inherits System.Windows.Window
    Implements Common.VB.Interfaces.IViewStateManagerClient

    ''' <summary>
    ''' Last address list given to DisplayData, kept so the map can be redrawn with the same data
    ''' when the filter changes.
    ''' </summary>
    Private _Adressen As List(Of AdresseKarteViewModel)
    Private _Rubriken As List(Of RubrikViewModel)
    ''' <summary>
    ''' GUIDs of the selected categories; a pin is visible only if its address's category GUID is in
    ''' this list.
    ''' </summary>
    Private _RubrikFilter As New List(Of String)
    Private _RubrikSelectionVM As RubrikSelectionViewModel
    ''' <summary>
    ''' Built lazily on the first focus of the address box; an empty Content marks it as not yet
    ''' configured.
    ''' </summary>
    Private _ttInfoAddress As New System.Windows.Controls.ToolTip

    Public ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements Common.VB.Interfaces.IViewStateManagerClient.VSM
        Get
            ' FindResource throws if no resource with the key "VSM" can be found from this window.
            Return DirectCast(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
        End Get
    End Property

#Region "Events"
    Private Sub Evt_KarteArbAufListWnd_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Reuses the stored lists, so DisplayData must have been called before the window loads,
        ' or the error is reported through the message box.
        Try
            ' Alle Filter sind zu Beginn aktiv:
            _RubrikSelectionVM.SelectAllItems()
            SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)
            DisplayData(_Adressen, _Rubriken, radmapArbAufList.ZoomLevel)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpLeftArea_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpLeftArea.Collapsed
        Try
            ' Marked handled so this routed event does not reach handlers further up the element
            ' tree.
            e.Handled = True
            ' Katch unwanted runtime events during component init
            If IsLoaded = False Then Exit Sub
            Dim intGridCol = Grid.GetColumn(radexpLeftArea)
            With grdMap.ColumnDefinitions(intGridCol)
                ' Only an absolute width is saved, so collapsing a column that is already Auto
                ' cannot overwrite the stored width; Auto then lets the column shrink to the
                ' collapsed expander.
                If .Width.IsAbsolute Then
                    AppSettings.ComputerUserSettings.WriteSetting("VSM_KarteArbAufListWnd_grdMap", "ExpandedLeftAreaWidth", .Width.Value)
                End If
                .Width = System.Windows.GridLength.Auto
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpLeftArea_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpLeftArea.Expanded
        Try
            e.Handled = True
            ' Katch unwanted runtime events during component init
            If IsLoaded = False Then Exit Sub
            Dim intGridCol = Grid.GetColumn(radexpLeftArea)
            With grdMap.ColumnDefinitions(intGridCol)
                If .Width.IsAuto Then
                    ' Falls back to 530 when no width has been stored; for example, a panel
                    ' collapsed at 420 is stored as 420 and reopens at 420.
                    Dim dblWidth As Double = CDbl(If(AppSettings.ComputerUserSettings.ReadSetting("VSM_KarteArbAufListWnd_grdMap", "ExpandedLeftAreaWidth", GetType(Double)), 530))
                    .Width = New System.Windows.GridLength(dblWidth)
                End If
            End With
            ' Expand treeview
            radexpRubrik.ExpandAll()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Collapsing the category panel applies the current selection: the filter is copied and all
    ''' pins are rebuilt. PreviewCollapsed blocks collapsing when nothing is selected.
    ''' </summary>
    Private Sub Evt_radexpRubrik_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpRubrik.Collapsed
        Try
            SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)
            DisplayData(_Adressen, _Rubriken, radmapArbAufList.ZoomLevel)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_RubrikSelectionVM_SelectionConfirmed(sender As Object, e As System.EventArgs)
        ' Collapsing here raises the Collapsed handler above, so confirming in the view model also
        ' applies the filter.
        radexpRubrik.CollapseAll()
    End Sub

    Private Sub Evt_txtAdresse_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtAdresse.GotFocus
        Try
            If IsNothing(_ttInfoAddress.Content) Then
                With _ttInfoAddress
                    .FontSize = 13
                    .FontWeight = FontWeights.Bold
                    .Background = New Media.SolidColorBrush(Media.Colors.White)
                    .Foreground = New Media.SolidColorBrush(Media.Colors.Navy)
                    .Content = "Benutzen Sie bei der Suche nach Adressen folgendes Format: " & vbCrLf &
                               "Ort, Straße und Hausnummer (optional). " & vbCrLf &
                               "Beispiel: München, Maximilianstraße 100" & vbCrLf &
                               "Statt dem Ort können Sie auch die Postleitzahl verwenden." & vbCrLf &
                               "Beispiel: 80539, Maximilianstraße 100" & vbCrLf &
                               "Alternativ können Sie auch einfach den Namen der Stadt oder des Ortes eingeben." & vbCrLf &
                               "Beispiel: München"
                    .PlacementTarget = txtAdresse
                    .Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom
                    .HorizontalOffset = 0
                    .VerticalOffset = 0
                    txtAdresse.ToolTip = _ttInfoAddress
                End With
            End If
            ' Opened on every focus; its placement is below the address box.
            _ttInfoAddress.IsOpen = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    
    Private Sub txtAdresse_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtAdresse.LostFocus
        txtAdresse.ToolTip = Nothing
    End Sub
#End Region

    Public Sub New()
        InitializeComponent()
        ' Created after InitializeComponent so that ucRubrikSelection already exists when it
        ' receives this view model.
        _RubrikSelectionVM = New RubrikSelectionViewModel()
        AddHandler _RubrikSelectionVM.SelectionConfirmed, AddressOf Evt_RubrikSelectionVM_SelectionConfirmed
        ucRubrikSelection.DataContext = _RubrikSelectionVM

    End Sub

    ''' <summary>
    ''' Replaces everything on the information layer; pintZoomFaktor is only used to center the map
    ''' after drawing.
    ''' </summary>
    Public Sub DisplayData(pAdressen As List(Of AdresseKarteViewModel),
                           pRubriken As List(Of RubrikViewModel),
                           pintZoomFaktor As Integer)
        Try
            '(Re-)fill the list of Rubriken
            _Rubriken = pRubriken
            ' Must run after _Rubriken is set, since it reads that list and resets the filter from
            ' the view model's selection.
            RefreshRubrikList()

            _Adressen = pAdressen

            'Clear the Map Layer from any pinpoint to set new pinpoints
            MapToolSet.ClearLayer(informationLayer)

            'Read the symbol size setting
            Dim blnSymbolSizeIsLarge As Boolean = AppData.Einstellungen.SymboleKarteGross

            'Add pinpoints foreach adresse:
            Dim objMapPinPointSpecial As MapPinPointSpecial
            Dim lisMapPinPoints As New List(Of MapPinPointSpecial)
            For Each objAdresse As AdresseKarteViewModel In pAdressen

                ' Pins are only created for a found location, so an address at 0,0 gets no pin at all.
                If objAdresse.Location.Latitude <> 0 Or objAdresse.Location.Longitude <> 0 Then

                    Dim brushColor As Media.SolidColorBrush
                    Dim imgSource As Media.Imaging.BitmapImage
                    ' Company addresses get a white house icon whatever their status; the others
                    ' get a location icon colored by BearbStatus: "geplant" light green,
                    ' "ungeplant" salmon, and any other value red.
                    If objAdresse.Firma Then
                        brushColor = New Media.SolidColorBrush(Media.Colors.White)
                        imgSource = New Media.Imaging.BitmapImage(New Uri("/Graphics/home_32.png", UriKind.Relative))
                    Else
                        If objAdresse.BearbStatus = "geplant" Then
                            brushColor = New Media.SolidColorBrush(Media.Colors.LightGreen)
                        ElseIf objAdresse.BearbStatus = "ungeplant" Then
                            brushColor = New Media.SolidColorBrush(Media.Colors.Salmon)
                        Else
                            brushColor = New Media.SolidColorBrush(Media.Colors.Red)
                        End If
                        imgSource = New Media.Imaging.BitmapImage(New Uri("/Graphics/location_24.png", UriKind.Relative))
                    End If

                    'Suche die Rubrik mit der gewünschten GUID, die width = Rubrik Farbe sein soll
                    Dim objRubrik = _Rubriken.FirstOrDefault(Function(r) String.Equals(r.ArbAufRubrikGUID, objAdresse.ArbAufRubrikGUID, StringComparison.OrdinalIgnoreCase))
                    ' With no matching category or an empty color, the border is black.
                    Dim borderBrush As Media.Brush = If(String.IsNullOrEmpty(objRubrik?.Farbe), Media.Brushes.Black, objRubrik.FarbeBrush)

                    ' An empty GUID becomes Nothing, so an address without a category is shown
                    ' only if the filter contains Nothing; an address whose GUID is not selected
                    ' still gets a pin, just collapsed.
                    Dim blnIsRubrikSelected = _RubrikFilter.Contains(If(String.IsNullOrEmpty(objAdresse.ArbAufRubrikGUID), Nothing, objAdresse.ArbAufRubrikGUID))

                    'Prepare the tool tip description
                    Dim strToolTip As String = objAdresse.Bezeichnung
                    ' Codes "I03" and "I19" add a second line naming the kind of record; any other
                    ' code leaves the name alone.
                    If Not IsNothing(objAdresse.KategoreCodexID) Then
                        Select Case objAdresse.KategoreCodexID
                            Case "I03"
                                strToolTip &= vbCrLf & "[Arbeitsauftrag]"
                            Case "I19"
                                strToolTip &= vbCrLf & "[Besuchsbericht]"
                        End Select
                    End If

                    ' The label text appears on the pin only when the large-symbol setting is on;
                    ' otherwise the text is only in the tooltip.
                    objMapPinPointSpecial = New MapPinPointSpecial() With {.Location = objAdresse.Location,
                        .ToolTip = strToolTip,
                        .Background = brushColor,
                        .Foreground = New Media.SolidColorBrush(Media.Colors.Navy),
                        .Text = If(blnSymbolSizeIsLarge, strToolTip, String.Empty),
                        .Image = imgSource,
                        .Visibility = If(blnIsRubrikSelected, Visibility.Visible, Visibility.Collapsed),
                        .BorderBrush = borderBrush}

                    lisMapPinPoints.Add(objMapPinPointSpecial)

                End If

            Next

            ' With no located address nothing is drawn and the map keeps its previous center and
            ' zoom.
            If lisMapPinPoints.Count > 0 Then

                'Draw the pinpoints into the mapview
                MapToolSet.DrawPinPoints(radmapArbAufList, informationLayer, lisMapPinPoints, False, 0, True)

                'Recenter the mapview:
                Dim objLocation As New Location With {
                    .Latitude = lisMapPinPoints(lisMapPinPoints.Count - 1).Location.Latitude,
                    .Longitude = lisMapPinPoints(lisMapPinPoints.Count - 1).Location.Longitude}
                MapToolSet.SetCenterView(radmapArbAufList, objLocation, pintZoomFaktor)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub RefreshRubrikList()
        ' The view model receives the underlying models rather than the wrapping view models.
        Dim lisRubrik = _Rubriken.Select(Function(x) x.Model).ToList()
        _RubrikSelectionVM.RefreshItemsSource(lisRubrik)
        ' Refreshing the items may change the selection, so the filter is copied again straight
        ' after.
        SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)
    End Sub

    Private Sub SetRubrikFilter(plisRubrikenGUIDs As List(Of String))
        ' A copy, so later changes to the view model's list do not alter the filter until
        ' SetRubrikFilter is called again; the header shows the matching selection title.
        _RubrikFilter = New List(Of String)(plisRubrikenGUIDs)
        txbRubrikHeader.Text = _RubrikSelectionVM.SelectedRubrikenTitle
    End Sub


    Private Async Sub Evt_radbtnSearchAddress_Click(sender As Object, e As RoutedEventArgs)
        Try
            Await StartSearchAddressAsync()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Async Sub Evt_radexpRubrik_PreviewCollapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpRubrik.PreviewCollapsed
        Try
            ' An empty selection cancels the collapse so the panel stays open and the filter is
            ' never set to nothing.
            If _RubrikSelectionVM.SelectedRubriken.Count = 0 Then
                e.Handled = True
                ' Warten auf den nächsten Dispatcher-Zyklus, damit er sich immer öffnet
                Await Task.Yield()
                MessageBox.Show("Bitte wählen Sie mindestens eine Rubrik aus.", "WinGALLENEX - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Async Sub Evt_txtAdresse_KeyDown(sender As Object, e As Input.KeyEventArgs)
        Try
            ' Only Enter starts a search; other keys pass through unchanged.
            If e.Key = Key.Enter Then
                Await StartSearchAddressAsync()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

   
    Private Async Function StartSearchAddressAsync() As Task

        Try
            ' An empty box starts no search and leaves the tooltip open.
            If String.IsNullOrEmpty(txtAdresse.Text) = False Then

                'Hide tooltips
                _ttInfoAddress.IsOpen = False

                'Search address an put result into the mapview
                Await MapToolSet.SearchAddressAsync(radmapArbAufList, informationLayer, txtAdresse.Text.Trim)

            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

End Class

End Namespace
