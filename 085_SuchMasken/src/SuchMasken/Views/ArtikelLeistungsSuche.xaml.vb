' Resizes the grid row of the search view's options expander when it is collapsed or expanded. The
' expanded height is saved in the view model's settings under its storage key and restored on the
' next expand. The view-state manager is looked up from the "VSM" resource.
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
Partial Public Class ArtikelLeistungsSuche
    Implements IViewStateManagerClient

    Private ReadOnly Property VM As ArtikelLeistungsSucheViewModel
        Get
            Return CType(DataContext, ArtikelLeistungsSucheViewModel)
        End Get
    End Property

    Private ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Looked up on each access; FindResource throws if no "VSM" resource is in scope.
            Return CType(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
        End Get
    End Property


    Public Sub New()
        InitializeComponent()
    End Sub


#Region "Controlevents"
    Private Sub Evt_radexpOptionen_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpOptionen.Collapsed
        Try
            e.Handled = True
            ' Events raised before the view is loaded are ignored, so the row keeps its XAML
            ' height until then.
            If (Not IsLoaded) Then
                Return
            End If

            Dim iCol As Integer = Grid.GetRow(radexpOptionen)
            Dim rowCol As RowDefinition = grdMain.RowDefinitions(iCol)

            ' Only a fixed pixel height is stored, and the storage key is used as it is, with no
            ' check for empty.
            If (rowCol.Height.IsAbsolute) Then VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", rowCol.Height.Value)
            rowCol.Height = GridLength.Auto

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

            Dim iCol As Integer = Grid.GetRow(radexpOptionen)
            Dim rowCol As RowDefinition = grdMain.RowDefinitions(iCol)

            If (rowCol.Height.IsAuto) Then
                ' A stored value wins; otherwise the row gets a quarter of the grid's current
                ' height, e.g. 200 px for an 800 px grid.
                Dim ExpandedWidth As Double = If(VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", GetType(Double)), grdMain.ActualHeight / 4)
                rowCol.Height = New GridLength(ExpandedWidth)
            End If

        Catch ex As Exception
           DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

#End Region

End Class
End Namespace
