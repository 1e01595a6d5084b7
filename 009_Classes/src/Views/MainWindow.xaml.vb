' Starts the import as soon as the window loads and closes the window when it ends. While the view
' model reports busy, a close attempt shows a notice and is cancelled.
Imports Common.VB.Dialogs

Namespace Views
Public Class MainWindow

	Private Property IsClosing As Boolean = False
	Private ReadOnly Property VM As ViewModels.MainWindowViewModel
		Get
			Return DataContext
		End Get
	End Property
	Private Sub Evt_MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Try
			If VM.IsBusy = True Then
				' IsClosing stays set while the notice is open, so a Loaded handler finishing
				' meanwhile does not close the window under it.
				IsClosing = True
				MessageBox.Show("Bitte warten Sie, bis der Vorgang abgeschlossen ist.", "Schließen derzeit nicht möglich", MessageBoxButton.OK, MessageBoxImage.Information)
				IsClosing = False
				If VM.IsBusy = True Then
					e.Cancel = True
				End If
			End If
		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			IsClosing = False
		End Try
	End Sub

	Private Async Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Try
			Await VM.ImportAusfuehrenAsync()
			If VM.IsBusy = False And IsClosing = False Then
				Me.Close()
			End If
		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			VM.IsBusy = False
			IsClosing = False
			Me.Close()
		End Try
	End Sub
End Class
End Namespace
