' Code-behind for a print-parameter control: the header-text button forwards to the view model
' taken from DataContext, and any exception is shown in an error dialog.
Imports System.Windows
Imports Common.VB.Dialogs
Imports CommonWinArchiv.ViewModels

Namespace CommonWinArchiv.Views

''' <summary>
''' Interaction logic for DruckParamBildDokuUserCtrl.xaml
''' </summary>
Partial Public Class DruckParamBildDokuUserCtrl

  ''' <summary>
  ''' Is Nothing when DataContext is not this view model type, in which case the click raises an
  ''' exception that the handler catches and shows.
  ''' </summary>
  Private ReadOnly Property VM As DruckParamBildDokuViewModel
    Get
      Return TryCast(DataContext, DruckParamBildDokuViewModel)
    End Get
  End Property

#Region "Button btnBildDokuKopftextRTF"

  Private Sub Evt_btnBildDokuKopftextRTF_Click(sender As Object, e As RoutedEventArgs) Handles btnBildDokuKopftextRTF.Click
    Try
      VM.StartWinRTFLight()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

#End Region ' Button btnBildDokuKopftextRTF

End Class

End Namespace
