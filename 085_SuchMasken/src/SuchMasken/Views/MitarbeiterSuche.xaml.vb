' Code-behind for an employee search view that preserves the height of the options row while the
' options expander is collapsed and reopened. Collapsing stores the row's fixed height under the
' view model's storage key, combined with the grid name and a suffix, and then sets the row to
' Auto. Expanding reads the stored height back, falling back to a quarter of the grid's actual
' height when the setting is absent. Both handlers mark the event handled and do nothing before
' the view has loaded. The view model is the DataContext, and the view state manager is the "VSM"
' resource.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.ViewModels
Imports SuchMasken.ViewModels

Namespace SuchMasken.Views

Partial Public Class MitarbeiterSuche
	Implements IViewStateManagerClient

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Throws on a DataContext of a different type, so the view model must be assigned before any
    ''' expander event.
    ''' </summary>
    Private ReadOnly Property VM As MitarbeiterSucheViewModel
        Get
            Return DirectCast(DataContext, MitarbeiterSucheViewModel)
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

            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' Star or Auto heights are skipped, keeping the last fixed height in the settings.
                If .Height.IsAbsolute Then
                    VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", .Height.Value)
                End If
                .Height = GridLength.Auto
            End With
        Catch ex As Exception
            ' Failures become an error dialog instead of propagating from the handler.
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpOptionen_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpOptionen.Expanded
        Try
            e.Handled = True

            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' An Auto row gets the stored height. Without one, a grid 600 high yields 150
                ' pixels.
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
