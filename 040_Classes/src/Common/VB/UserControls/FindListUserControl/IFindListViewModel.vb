' Contract for a find-list view model: a window title, an observable SelectedItems collection, and
' ISettings with a StorageKey next to LoadSettings and SaveSettings. SelectionRequested passes
' CancelEventArgs, so handlers can set Cancel.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Common.VB.Interfaces

Namespace Common.VB.UserControls.FindListUserControl
    Public Interface IFindListViewModel
        Event SelectionRequested As EventHandler(Of CancelEventArgs)

        ReadOnly Property SelectedItems As ObservableCollection(Of Object)
        ReadOnly Property Settings As ISettings
        ReadOnly Property StorageKey As String
        ReadOnly Property WindowTitle As String

        Sub ClearItems()
        Sub LoadSettings()
        Sub SaveSettings()

    End Interface

End Namespace
