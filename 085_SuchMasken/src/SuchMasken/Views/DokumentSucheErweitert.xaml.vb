' Code-behind for an extended search view that keeps the user-chosen width of the grid column
' holding the right-hand expander. On collapse, a fixed column width is saved to the view model's
' settings, and the column changes to Auto so only the collapsed expander's space remains. On
' expand, the saved width is restored, or a third of the grid's current width is used when nothing
' is stored yet. The key combines the view model's storage key, the grid name and a fixed suffix.
' The view model is cast from DataContext, and the view state manager is looked up as resource
' "VSM".
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.ViewModels
Imports SuchMasken.ViewModels

Namespace SuchMasken.Views

Partial Public Class DokumentSucheErweitert
	Implements IViewStateManagerClient

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' A DataContext of another type makes this cast throw, which the handlers' Catch blocks turn
    ''' into an error dialog.
    ''' </summary>
    Private ReadOnly Property VM As DokumentSucheErweitertViewModel
        Get
            Return DirectCast(DataContext, DokumentSucheErweitertViewModel)
        End Get
    End Property

    Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            Return DirectCast(FindResource("VSM"), ViewStateManager.ViewStateManager)
        End Get
    End Property

#Region "Evt_radexpRightArea"

    Private Sub Evt_radexpRightArea_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpRightArea.Collapsed
        Try
            e.Handled = True

            ' Nothing is written or resized while the view is still loading.
            If Not IsLoaded Then Exit Sub

            Dim column As Integer = Grid.GetColumn(radexpRightArea)
            With grdMain.ColumnDefinitions(column)
                ' A Star or Auto width is not stored, so the previously saved pixel width
                ' survives.
                If .Width.IsAbsolute Then
                    VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedRightAreaWidth", .Width.Value)
                End If
                .Width = GridLength.Auto
            End With
        Catch ex As Exception
            ' Exceptions are reported through the dialog service rather than escaping the event.
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpRightArea_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpRightArea.Expanded
        Try
            e.Handled = True

            If Not IsLoaded Then Exit Sub

            Dim column As Integer = Grid.GetColumn(radexpRightArea)
            With grdMain.ColumnDefinitions(column)
                ' Resizing happens only from Auto. For example, with no stored width and a grid
                ' 900 wide, the column gets 300 pixels.
                If .Width.IsAuto Then
                    Dim value As Double = CDbl(
                        If(VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedRightAreaWidth", GetType(Double)),
                           grdMain.ActualWidth / 3))
                    .Width = New GridLength(value)
                End If
            End With
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

#End Region

End Class

End Namespace
