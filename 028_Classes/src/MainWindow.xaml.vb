' Code-behind for the main window. It creates MainWindowViewModel as the DataContext, awaits its
' version check on Loaded, and quits the application when that check leaves no error message.
' Closing is refused while the view model reports IsBusy.
Imports Common.VB.Dialogs
Imports System.Windows
Imports System.Windows.Controls

Public Class MainWindow

#Region "Property"
  ''' <summary>
  ''' DirectCast throws if the DataContext has been replaced by some other type.
  ''' </summary>
  Private ReadOnly Property VM As ViewModels.MainWindowViewModel
    Get
      Return DirectCast(Me.DataContext, ViewModels.MainWindowViewModel)
    End Get
  End Property
#End Region

  Private Sub Evt_MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      ' Cancelling the close keeps the window open until the running work finishes.
      If VM.IsBusy Then
        MessageBox.Show("Bitte warten Sie, bis der Vorgang abgeschlossen ist.", "Schließen derzeit nicht möglich",
        MessageBoxButton.OK, MessageBoxImage.Asterisk)
        e.Cancel = True
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Public Sub New()
    InitializeComponent()
    Me.DataContext = New ViewModels.MainWindowViewModel()
  End Sub

  ''' <summary>
  ''' Async Sub: exceptions thrown after the Await still land in this Try, because the Await resumes
  ''' inside it.
  ''' </summary>
  Private Async Sub Evt_MainWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

    Try
      'Objekte erzeugen, Netzwerk-Update ausführen und drucker ermitteln mit Versioncheck
      Await VM.VersionPruefenAsync()
      ' An empty Fehlermeldung counts as success and ends the application; otherwise the window
      ' stays open.
      If String.IsNullOrEmpty(VM.Fehlermeldung) Then Application.Current.Shutdown()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Application.Current.Shutdown()
    End Try
  End Sub

End Class
