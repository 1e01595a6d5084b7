' Code-behind for a project repair search view that saves and restores the options row height
' around collapsing and expanding the options expander. Collapse writes the row's fixed height to
' the view model's settings, keyed by its storage key plus grid name and a suffix, then sets the
' row to Auto. Expand reads the value back and applies it as a pixel height, or uses a quarter of
' the grid's actual height if nothing was saved. The view model is taken from DataContext, and the
' view state manager comes from the "VSM" resource.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.ViewModels
Imports SuchMasken.ViewModels

Namespace SuchMasken.Views

Partial Public Class ProjektReparaturSuche
	Implements IViewStateManagerClient

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' DirectCast fails with an exception when DataContext is not this view model type.
    ''' </summary>
    Private ReadOnly Property VM As ProjektReparaturSucheViewModel
        Get
            Return DirectCast(DataContext, ProjektReparaturSucheViewModel)
        End Get
    End Property

    Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            Return DirectCast(FindResource("VSM"), ViewStateManager.ViewStateManager)
        End Get
    End Property

    Private Sub Evt_radexpOptionen_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpOptionen.Collapsed
        Try
            e.Handled = True

            ' Before loading completes, expander events neither persist a height nor change the
            ' row.
            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' Saving only a fixed height means a Star or Auto row leaves the earlier stored
                ' value unchanged.
                If .Height.IsAbsolute Then
                    VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", .Height.Value)
                End If
                .Height = GridLength.Auto
            End With
        Catch ex As Exception
            ' Errors are shown to the user rather than thrown out of the event handler.
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpOptionen_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpOptionen.Expanded
        Try
            e.Handled = True

            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' Only an Auto row is given a height. With no saved value and a grid 1000 high,
                ' the row becomes 250 pixels.
                If .Height.IsAuto Then
                    Dim value As Double = CDbl(
                        If(VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", GetType(Double)),
                           grdMain.ActualHeight / 4))
                    .Height = New GridLength(value)
                End If
            End With
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

End Class

End Namespace
