' Window that starts the database update on a BackgroundWorker when it loads and binds its display
' to the DbUpdater in its DataContext. The OK button stays hidden until the worker completes, and
' closing is refused until then.
Imports System.ComponentModel
Imports System.Windows

Public Class MainWindow

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		btnOk.Visibility = Visibility.Hidden
		' The same DbUpdater instance is passed as the worker argument and later read back from
		' DataContext.
		Dim worker As BackgroundWorker = CType(FindResource("backgroundWorker"), BackgroundWorker)
		Dim updater = CType(DataContext, DbUpdater)
		worker.RunWorkerAsync(updater)
	End Sub

	Private Sub backgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs)
		Dim updater As DbUpdater = CType(e.Argument, DbUpdater)
		' The Boolean result is not used; failure is detected through ErrMsg in the completion
		' handler.
		updater.PerformDBUpdate(AppSettings.DbSettings, AppSettings.DBUpdate = AppSettings.DbUpdateState.Repair)
	End Sub

	Private Sub backgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
		Dim updater As DbUpdater = CType(DataContext, DbUpdater)
		Dim errMsg = updater.ErrMsg
		' e.Error covers exceptions escaping PerformDBUpdate, while ErrMsg covers failures it
		' caught itself; both set exit code -1.
		If Not (e.Error Is Nothing) Then
			MessageBox.Show(e.Error.Message, "Datenbank-Aktualisierung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
			AppSettings.AppExitCode = -1
		ElseIf Not String.IsNullOrEmpty(errMsg) Then
			MessageBox.Show(errMsg, "Datenbank-Aktualisierung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
			AppSettings.AppExitCode = -1
		End If
		btnOk.Visibility = Visibility.Visible
	End Sub


	Private Sub BackgroundWorkerTest_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
		' The OK button becomes visible only on completion, so until then closing is cancelled and
		' the hint is shown.
		If btnOk.Visibility <> Visibility.Visible Then
			lblHint.Visibility = Visibility.Visible
			e.Cancel = True
		End If
	End Sub

	Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
		Close()
	End Sub
End Class
