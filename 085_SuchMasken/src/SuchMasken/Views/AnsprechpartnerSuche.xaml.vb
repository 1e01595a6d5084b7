' Sizes the grid row that holds the options expander to match whether it is open, and remembers
' the user's expanded height in the view model's settings under its storage key. The Loaded
' handler applies the view model's initial state. After that, the expander events drive the same
' two helpers; before loading they are ignored.
Imports System.ComponentModel.Composition
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Common.VB.Interfaces
Imports SuchMasken.Classes
Imports SuchMasken.ContainerBootStrapper
Imports SuchMasken.ViewModels
Imports Telerik.Windows
Imports Telerik.Windows.Controls

Namespace SuchMasken.Views
Partial Public Class AnsprechpartnerSuche
    Implements IViewStateManagerClient

    Private ReadOnly Property VM As AnsprechpartnerSucheViewModel
        Get
            ' Every member below reads the view model through this cast, so the DataContext must
            ' be an AnsprechpartnerSucheViewModel before they run.
            Return CType(DataContext, AnsprechpartnerSucheViewModel)
        End Get
    End Property

    Private _VSM As Common.VB.Classes.ViewStateManager.ViewStateManager
    Private ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            If IsNothing(_VSM) Then
                ' Created once, on first access: without a storage key a fresh manager of its own
                ' is used, otherwise the shared "VSM" resource.
                _VSM = If(String.IsNullOrEmpty(VM.StorageKey), New Common.VB.Classes.ViewStateManager.ViewStateManager(), CType(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager))
            End If
            Return _VSM
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Methods"
    Private Sub Evt_AnsprechpartnerSuche_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            If (VM.OptionsAreaExpanded) Then
                OnOptionsAreaExpanded()
            Else
                ' Passing False keeps this first collapse from overwriting the stored expanded
                ' height.
                OnOptionsAreaCollapsed(False)
            End If
        Catch ex As Exception
             DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub
#End Region

#Region "Controlevents"
    Private Sub Evt_radexpOptionen_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpOptionen.Collapsed
        Try
            ' Marks the routed event handled so it does not bubble further; the guard below leaves
            ' sizing before load to the Loaded handler.
            e.Handled = True
            If (Not IsLoaded) Then
                Return
            End If
            OnOptionsAreaCollapsed(True)
        Catch ex As Exception
           DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpOptionen_Expanded(sender As Object, e As RadRoutedEventArgs) Handles radexpOptionen.Expanded
        Try
            e.Handled = True
            If (Not IsLoaded) Then
                Return
            End If
            OnOptionsAreaExpanded()
        Catch ex As Exception
           DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub
#End Region

#Region "Hilfsmethoden"
    Private Sub OnOptionsAreaCollapsed(pbolStoreExpandedOptionsHeight As Boolean)
        Dim iCol As Integer = Grid.GetRow(radexpOptionen)
        Dim rowCol As RowDefinition = grdMain.RowDefinitions(iCol)

        ' Saves only a fixed pixel height, and only on a user collapse with a non-empty storage
        ' key; Auto or star heights are not stored.
        If (rowCol.Height.IsAbsolute AndAlso (pbolStoreExpandedOptionsHeight And Not String.IsNullOrEmpty(VM.StorageKey))) Then VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", rowCol.Height.Value)
        rowCol.Height = GridLength.Auto
        Return
    End Sub

    Private Sub OnOptionsAreaExpanded()
        Dim iCol As Integer = Grid.GetRow(radexpOptionen)
        Dim rowCol As RowDefinition = grdMain.RowDefinitions(iCol)

        If (rowCol.Height.IsAuto) Then
            ' With no storage key, or when nothing is read back, this stays Nothing and the row
            ' falls back to a quarter of the grid: an 800 px grid gives 200 px, while a stored 250
            ' gives 250.
            Dim ExpandedWidth = If(Not String.IsNullOrEmpty(VM.StorageKey), VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", GetType(Double)), Nothing)
            rowCol.Height = New GridLength(If(ExpandedWidth, grdMain.ActualHeight / 4))
        End If
        Return
    End Sub
#End Region
End Class
End Namespace
