' Code-behind for the main window. On Loaded it subscribes to the view model's CloseMessage, fills
' the view-state list and restores the saved states. The expander handlers save a row height or
' column width to the user settings on collapse and read it back on expand, using the window name
' as section. StateChanged copies minimize and restore onto a second window whose handle comes
' from AppSettings. Closing is driven only by a CloseMessage sent by this window's own view model.
Imports System.ComponentModel
Imports Common.Classes.ViewStateManager
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Messages

Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Messaging
Imports Telerik.Windows.Controls


Public Class MainWindow

#Region "Properties"

    ''' <summary>
    ''' Starts empty; InitViewStateManager must fill ViewStates before RestoreViewState can restore
    ''' anything.
    ''' </summary>
    Private _ViewStateManager As New ViewStateManager

    Private ReadOnly Property ViewStateManager As ViewStateManager
        Get
            Return Me._ViewStateManager
        End Get
    End Property

    ''' <summary>
    ''' A cast of DataContext: it throws if DataContext is some other type and gives Nothing if no
    ''' DataContext is set.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            Return CType(Me.DataContext, ViewModels.MainWindowViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Gives the class name "MainWindow", which is used as the settings section; renaming the class
    ''' changes every key, so earlier saved values would no longer be found.
    ''' </summary>
    Public ReadOnly Property WindowName() As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

#End Region

#Region "Initialize"


#End Region

#Region "Events"

#Region "Window Events"

    ''' <summary>
    ''' The order matters: the list of view states is built before RestoreViewState runs, and any
    ''' exception is shown in a dialog instead of stopping the load.
    ''' </summary>
    Private Sub Evt_MainWindow_Loaded(ByVal sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            Call AddEventHandlers()

            Call InitViewStateManager()

            Call ViewStateManager.RestoreViewState(Me)

            ' Standard-Focus auf Warengruppen setzen
            Call Keyboard.Focus(Me.ucWLGruppeView)

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        Try
            '' Neu: als modeless Dialog 

            Static _eStatePrev As WindowState = WindowState.Normal

            ' Handle of the second window whose minimize and restore follow this window.
            Dim hwnd = AppSettings.Instance.HwndPosErf

            ' That window is enabled around each call and left disabled again afterwards; going
            ' from Normal to Maximized or back does not touch it, because restore runs only when
            ' the previous state was Minimized.
            If WindowState = WindowState.Minimized Then
                'minimize
                Global.Common.VB.Classes.WindowHelper.EnableWindow(hwnd)
                Global.Common.VB.Classes.WindowHelper.MinimizeWindow(hwnd)
                Global.Common.VB.Classes.WindowHelper.DisableWindow(hwnd)
            ElseIf _eStatePrev = WindowState.Minimized Then
                'restore
                Global.Common.VB.Classes.WindowHelper.EnableWindow(hwnd)
                Global.Common.VB.Classes.WindowHelper.RestoreWindow(hwnd)
                Global.Common.VB.Classes.WindowHelper.DisableWindow(hwnd)
            End If
            ' The Static variable keeps its value between calls and starts as Normal, so the first
            ' restore check works correctly.
            _eStatePrev = Me.WindowState

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Expander Events"

    ''' <summary>
    ''' Handles both detail expanders: it stores the expanded height of the row that holds the
    ''' expander, then lets that row shrink.
    ''' </summary>
    Private Sub Evt_radexpDetails_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles _
            radexpLeistDetails.Collapsed, _
            radexpArtikelDetails.Collapsed

        Dim tmpGridView As Grid
        Dim intSourceRow As Integer
        Dim tmpExpander As RadExpander

        Try
            If Me.IsLoaded = False Then Exit Sub

            tmpExpander = CType(sender, RadExpander)

            ' Maps the expander to its grid by name; if neither name matches, tmpGridView stays
            ' Nothing, the With block throws, and the error dialog is shown.
            tmpGridView = If(tmpExpander.Name = radexpArtikelDetails.Name, Me.grdArtikel, Nothing)
            If IsNothing(tmpGridView) = True Then
                tmpGridView = If(tmpExpander.Name = radexpLeistDetails.Name, Me.grdLeistungen, Nothing)
            End If

            ' The expander's row number is used as an index into the mapped grid's rows, so the
            ' expander must sit directly in that grid.
            intSourceRow = Grid.GetRow(tmpExpander)

            With tmpGridView.RowDefinitions(intSourceRow)

                ' Only a pixel height is saved, so collapsing a row that is already Auto keeps the
                ' stored value; for grdArtikel the key is "grdArtikel_ExpandedDetailsHeight" in
                ' section "MainWindow".
                If .Height.IsAbsolute = True Then
                    ' save expanded Height
                    Call AppSettings.Instance.UserSettings.WriteSetting(Me.WindowName, _
                                                                        tmpGridView.Name & "_ExpandedDetailsHeight", _
                                                                         .Height.Value)
                End If

                .Height = GridLength.Auto
            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radexpDetails_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles _
            radexpLeistDetails.Expanded, _
            radexpArtikelDetails.Expanded

        Dim tmpGridView As Grid
        Dim intSourceRow As Integer
        Dim tmpExpander As RadExpander

        Dim dblValue As Double
        Dim tmpObject As Object

        Try
            If Me.IsLoaded = False Then Exit Sub

            tmpExpander = CType(sender, RadExpander)

            tmpGridView = If(tmpExpander.Name = radexpArtikelDetails.Name, Me.grdArtikel, Nothing)
            If IsNothing(tmpGridView) = True Then
                tmpGridView = If(tmpExpander.Name = radexpLeistDetails.Name, Me.grdLeistungen, Nothing)
            End If

            intSourceRow = Grid.GetRow(tmpExpander)

            With tmpGridView.RowDefinitions(intSourceRow)
                ' Acts only on an Auto row, so a row that already has a pixel height keeps it.
                If .Height.IsAuto = True Then

                    ' Read last ExpandedDetailsHeight
                    tmpObject = AppSettings.Instance.UserSettings.ReadSetting(Me.WindowName, tmpGridView.Name & "_ExpandedDetailsHeight", GetType(Double))

                    ' With no saved value it falls back to a quarter of the grid's current height:
                    ' an 800-pixel grid gives a 200-pixel row.
                    dblValue = CDbl(If(tmpObject IsNot Nothing, tmpObject, tmpGridView.ActualHeight / 4))

                    .Height = New GridLength(dblValue)
                End If
            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same save-then-Auto step for the project-position expander, but for its column in
    ''' grdMain and with the key "grdMain_ExpandedPrjPosWidth".
    ''' </summary>
    Private Sub Evt_radexpProjektPos_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpProjektPos.Collapsed
        Dim tmpColNr As Integer

        Try
            If Me.IsLoaded = False Then Exit Sub

            tmpColNr = Grid.GetColumn(Me.radexpProjektPos)

            With Me.grdMain.ColumnDefinitions(tmpColNr)
                If .Width.IsAbsolute = True Then
                    ' save expanded Width
                    Call AppSettings.Instance.UserSettings.WriteSetting(Me.WindowName, _
                                                                         Me.grdMain.Name & "_ExpandedPrjPosWidth", _
                                                                         .Width.Value)
                End If

                .Width = GridLength.Auto
            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radexpProjektPos_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpProjektPos.Expanded
        Dim tmpColNr As Integer

        Dim dblValue As Double
        Dim tmpObject As Object

        Try
            If Me.IsLoaded = False Then Exit Sub

            tmpColNr = Grid.GetColumn(Me.radexpProjektPos)

            With Me.grdMain.ColumnDefinitions(tmpColNr)
                If .Width.IsAuto = True Then
                    ' Read last expanded width
                    tmpObject = AppSettings.Instance.UserSettings.ReadSetting(Me.WindowName, Me.grdMain.Name & "_ExpandedPrjPosWidth", GetType(Double))

                    ' With no saved width it uses a third of grdMain's current width: 1200 pixels
                    ' give 400.
                    dblValue = CDbl(If(tmpObject IsNot Nothing, tmpObject, Me.grdMain.ActualWidth / 3))

                    .Width = New GridLength(dblValue)
                End If
            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region

#End Region

#Region "Add Event Handler"

    Private Sub AddEventHandlers()
        With Me
            ' Unregistering first means a second Loaded does not add a second handler; the
            ' ViewModelId token limits delivery to CloseMessages sent with that token.
            Call Messenger.Default.Unregister(Of CloseMessage)(Me, _
                                                               ViewModels.MainWindowViewModel.ViewModelId, _
                                                               AddressOf .Msg_VM_Close)

            Call Messenger.Default.Register(Of CloseMessage)(Me, _
                                                             ViewModels.MainWindowViewModel.ViewModelId, _
                                                             AddressOf .Msg_VM_Close)
        End With
    End Sub

#End Region

#Region "Init ViewState-Manager"

    ''' <summary>
    ''' Initialize ViewState-Manager + restore last ViewStates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitViewStateManager()
        Try

            ' Each entry is keyed by window name and control name. The grid views inside user
            ' controls use "ucName.gridName", such as "ucArtikel.radgrdArtikel", so
            ' radgrdProjektPos in ucAlleProjektPos and in ucNeueProjektPos get different keys. All
            ' five are added with IsColSortEnabled set to False.
            With ViewStateManager.ViewStates
                .Add(New WindowViewState(Me.WindowName, AppSettings.Instance.UserSettings))

                .Add(New GridViewState(Me.WindowName, Me.grdMain.Name, AppSettings.Instance.UserSettings))
                .Add(New GridViewState(Me.WindowName, Me.grdArtikel.Name, AppSettings.Instance.UserSettings))
                .Add(New GridViewState(Me.WindowName, Me.grdLeistungen.Name, AppSettings.Instance.UserSettings))

                .Add(New RadGridViewViewState(Me.WindowName, Me.ucLeistungen.Name & "." & Me.ucLeistungen.radgrdLeistungen.Name, AppSettings.Instance.UserSettings) With _
                 {.IsColSortEnabled = False})

                .Add(New RadGridViewViewState(Me.WindowName, Me.ucArtikel.Name & "." & Me.ucArtikel.radgrdArtikel.Name, AppSettings.Instance.UserSettings) With _
                 {.IsColSortEnabled = False})

                .Add(New RadGridViewViewState(Me.WindowName, Me.ucTitel.Name & "." & Me.ucTitel.radgrdTitel.Name, AppSettings.Instance.UserSettings) With _
                 {.IsColSortEnabled = False})

                .Add(New RadGridViewViewState(Me.WindowName, Me.ucAlleProjektPos.Name & "." & Me.ucAlleProjektPos.radgrdProjektPos.Name, AppSettings.Instance.UserSettings) With _
                 {.IsColSortEnabled = False})
                .Add(New RadGridViewViewState(Me.WindowName, Me.ucNeueProjektPos.Name & "." & Me.ucNeueProjektPos.radgrdProjektPos.Name, AppSettings.Instance.UserSettings) With _
                 {.IsColSortEnabled = False})

                .Add(New RadExpanderViewState(Me.WindowName, Me.radexpLeistDetails.Name, AppSettings.Instance.UserSettings))
                .Add(New RadExpanderViewState(Me.WindowName, Me.radexpArtikelDetails.Name, AppSettings.Instance.UserSettings))
                .Add(New RadExpanderViewState(Me.WindowName, Me.radexpProjektPos.Name, AppSettings.Instance.UserSettings))

            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Close View"

    Private Sub Msg_VM_Close(pMsg As CloseMessage)
        Try

            ' A CloseMessage with the right token but from another sender is ignored.
            If pMsg.Sender IsNot Me.VM Then Exit Sub

            ' If a result is given, it is set as DialogResult, which closes the window when it was
            ' opened with ShowDialog; in any other case Close is called.
            If pMsg.DialogResult Is Nothing = False Then
                Me.DialogResult = pMsg.DialogResult
                Exit Sub

            End If

            Me.Close()

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region

End Class
