Imports System.Windows
Imports CommonWinArchiv.ViewModels

Namespace CommonWinArchiv.Views

''' <summary>
''' Print dialog: the form of the module (DruckListen) and the module's own parameters (DruckParam); "Drucken" closes
''' it with DialogResult True once the input is valid (DruckParameterViewModel).
''' </summary>
Partial Public Class DruckParameter

  Private Sub Evt_btnDrucken_Click(sender As Object, e As RoutedEventArgs) Handles btnDrucken.Click
    If DirectCast(DataContext, DruckParameterViewModel).EingabeValidieren() Then
      DialogResult = True
    End If
  End Sub

End Class

End Namespace
