' Code-behind for a list of WLGruppe entries that forwards user input to WLGruppeViewModel
' commands. A left click on an item navigates to it. An unmodified Home key runs the home command.
' Each binding update of the list selects its first entry. On load, the view subscribes to refresh
' messages tokened with the view model's id, and a message naming Model refreshes the list's
' default collection view.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Messaging
Imports MeldaRo.Entities
Imports ProjektAssistent.ViewModels
Imports Common.Interfaces
Imports ProjektAssistent.Classes

Namespace Views
Public Class WLGruppeView: Inherits ViewBase

Private ReadOnly Property VM() As WLGruppeViewModel
  Get
    Return DataContext
  End Get
End Property

Public Sub New()
  InitializeComponent()

End Sub

Private Sub Evt_lstWLGruppenItem_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
  Try
    ' Only clicks whose routed source is a ContentPresenter holding a WLGruppe are handled; any
    ' other click passes through untouched.
    Dim mobjPresenter As ContentPresenter: mobjPresenter = TryCast(e.Source, ContentPresenter)
    If IsNothing(mobjPresenter) Then Exit Sub
    Dim mobjLBItem As WLGruppe
    mobjLBItem = TryCast(mobjPresenter.Content, WLGruppe)
    If IsNothing(mobjLBItem) Then Exit Sub
    VM.NavigateToCommand.Execute(mobjLBItem)
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub

Private Sub Evt_lstWLGruppen_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles lstWLGruppen.PreviewKeyDown
  Try
    If e.Key = Key.Home And e.KeyboardDevice.Modifiers = ModifierKeys.None Then
      VM.HomeCommand.Execute(Nothing)
      ' Marking the key handled stops the list from moving its own selection to the first item.
      e.Handled = True
    End If
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub


Private Sub Evt_lstWLGruppen_TargetUpdated(ByVal sender As Object, ByVal e As DataTransferEventArgs) Handles lstWLGruppen.TargetUpdated
  Try
    If lstWLGruppen.Items.Count > 0 Then lstWLGruppen.SelectedIndex = 0
  Catch ex As Exception

  End Try
End Sub


Private Sub Evt_WLGruppeView_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
  Try
    AddEventHandlers()
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub

Private Sub Msg_VM_Refresh(ByVal pMsg As ProjektAssistent.Messages.RefreshMessage)
  Try
    If pMsg.PropertyName = "Model" Then CollectionViewSource.GetDefaultView(lstWLGruppen.ItemsSource).Refresh()
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub

Private Sub AddEventHandlers()
  ' Unregistering first keeps a repeated Loaded event from registering the same handler twice.
  Messenger.Default.Unregister(Of ProjektAssistent.Messages.RefreshMessage)(Me,         WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
  Messenger.Default.Register(  Of ProjektAssistent.Messages.RefreshMessage)(Me,         WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
End Sub
End Class
End Namespace
