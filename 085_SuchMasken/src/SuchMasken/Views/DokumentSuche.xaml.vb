' Code-behind for a search view that remembers the height of the grid row holding the options
' expander across collapse and expand. On collapse, the row's fixed height is written to the view
' model's settings and the row switches to Auto, so it shrinks to the expander's header. On
' expand, that stored value is read back, or a quarter of the grid's current height is used if
' none was stored. The settings key is the view model's storage key plus the grid name and a fixed
' suffix. The view model comes from DataContext, and the view state manager comes from the
' resource named "VSM".
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.ViewModels
Imports SuchMasken.ViewModels

Namespace SuchMasken.Views

Partial Public Class DokumentSuche
	Implements IViewStateManagerClient

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' DirectCast throws if DataContext holds any other type, so every handler below needs the view
    ''' model already set.
    ''' </summary>
    Private ReadOnly Property VM As DokumentSucheViewModel
        Get
            Return DirectCast(DataContext, DokumentSucheViewModel)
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

            ' Expander events raised before the view has loaded write no setting and leave the row
            ' untouched.
            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' Only a fixed pixel height is saved; an Auto or Star row keeps whatever value was
                ' stored earlier.
                If .Height.IsAbsolute Then
                    VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedOptionsHeight", .Height.Value)
                End If
                .Height = GridLength.Auto
            End With
        Catch ex As Exception
            ' Handler exceptions are shown in a dialog instead of leaving the event.
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_radexpOptionen_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpOptionen.Expanded
        Try
            e.Handled = True

            If Not IsLoaded Then Exit Sub

            Dim row As Integer = Grid.GetRow(radexpOptionen)
            With grdMain.RowDefinitions(row)
                ' Only an Auto row is resized. With no stored value and a grid 800 high, the row
                ' becomes 200 pixels.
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
