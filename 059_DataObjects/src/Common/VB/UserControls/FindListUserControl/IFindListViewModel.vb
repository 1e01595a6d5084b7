' Describes a find-list view model that raises a cancelable selection request, exposes its chosen
' items as an observable collection, and loads or saves its settings through ISettings under a
' storage key.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Common.VB.UserControls.FindListUserControl

    Public Interface IFindListViewModel

        Event SelectionRequested As EventHandler(Of CancelEventArgs)

        ReadOnly Property SelectedItems As ObservableCollection(Of Object)

        ReadOnly Property Settings As Common.VB.Interfaces.ISettings

        ReadOnly Property StorageKey As String

        ReadOnly Property WindowTitle As String

        Sub ClearItems()

        Sub LoadSettings()

        Sub SaveSettings()

    End Interface

End Namespace
