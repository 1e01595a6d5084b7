' Places the right-hand expander of this extended search view in its own grid column. Collapsing
' saves a fixed column width in the view model's settings and sets the column to Auto; expanding
' restores that width or a fallback. The view-state manager comes from the "VSM" resource on every
' access.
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
Partial Public Class ArtikelLeistungsSucheErweitert
    Implements IViewStateManagerClient

    Private ReadOnly Property VM As ArtikelLeistungsSucheErweitertViewModel
        Get
            Return CType(DataContext, ArtikelLeistungsSucheErweitertViewModel)
        End Get
    End Property

    Private ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            Return CType(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Controlevents"
    Private Sub Evt_radexpRightArea_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpRightArea.Collapsed
        Try
            ' Handled stops the routed event from bubbling, and before Loaded nothing is resized.
            e.Handled = True
            If (Not IsLoaded) Then
                Return
            End If

            Dim iCol As Integer = Grid.GetColumn(radexpRightArea)
            Dim colColumn As ColumnDefinition = grdMain.ColumnDefinitions(iCol)

            ' Star or Auto widths are not saved; only an absolute width is written.
            If (colColumn.Width.IsAbsolute) Then VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedRightAreaWidth", colColumn.Width.Value)
            colColumn.Width = GridLength.Auto

        Catch ex As Exception
           DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpRightArea_Expanded(sender As Object, e As RadRoutedEventArgs) Handles radexpRightArea.Expanded
        Try
            e.Handled = True
            If (Not IsLoaded) Then
                Return
            End If

            Dim iCol As Integer = Grid.GetColumn(radexpRightArea)
            Dim colColumn As ColumnDefinition = grdMain.ColumnDefinitions(iCol)

            ' Only an Auto column is resized, so a column that already has a fixed width keeps it.
            If (colColumn.Width.IsAuto) Then
                ' Without a stored width, the column takes a third of the grid's current width: a
                ' 900 px grid gives 300 px.
                Dim ExpandedWidth As Double = If(VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedRightAreaWidth", GetType(Double)), grdMain.ActualWidth / 3)
                colColumn.Width = New GridLength(ExpandedWidth)
            End If

        Catch ex As Exception
           DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

#End Region

End Class
End Namespace
