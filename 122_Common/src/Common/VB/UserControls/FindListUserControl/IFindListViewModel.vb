' Find-list view model contract exposing selected items, a settings store and a storage key, with
' LoadSettings and SaveSettings for persisting state. SelectionRequested carries CancelEventArgs
' so handlers can cancel a request.
Imports Common.VB.Interfaces
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Common.VB.UserControls.FindListUserControl

    Public Interface IFindListViewModel

        ReadOnly Property SelectedItems As ObservableCollection(Of Object)
        ReadOnly Property Settings As ISettings
        ReadOnly Property StorageKey As String
        ReadOnly Property WindowTitle As String
        Event SelectionRequested As EventHandler(Of CancelEventArgs)
        Sub ClearItems()
        Sub LoadSettings()

        Sub SaveSettings()

    End Interface

End Namespace
