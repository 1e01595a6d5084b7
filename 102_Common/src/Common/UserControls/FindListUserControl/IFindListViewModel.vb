' Contract a find-list host uses: it reads the selection and window title, listens for selection
' requests, and loads and saves settings through Settings under StorageKey.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Common.Interfaces

Namespace Common.UserControls.FindListUserControl
Public Interface IFindListViewModel
	Event SelectionRequested As EventHandler(Of CancelEventArgs)
	ReadOnly Property SelectedItems As ObservableCollection(Of Object)
	ReadOnly Property Settings As ISettings
	ReadOnly Property StorageKey As String
	ReadOnly Property WindowTitle As String
	Sub LoadSettings()
	Sub SaveSettings()
End Interface
End Namespace
