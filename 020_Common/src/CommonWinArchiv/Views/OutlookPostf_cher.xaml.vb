Imports System.Windows
Imports Common.VB.Dialogs
Imports CommonWinArchiv.ViewModels

Namespace CommonWinArchiv.Views

''' <summary>
''' Dialog to choose the shown, monitored and closed-projects Outlook folders (OutlookPostfächerViewModel).
''' </summary>
Partial Public Class OutlookPostfächer

  Private ReadOnly Property VM As OutlookPostfächerViewModel
    Get
      Return TryCast(DataContext, OutlookPostfächerViewModel)
    End Get
  End Property

  ''' <summary>True unless the choice was saved (020's MailUserCtrl reloads its folder list only then).</summary>
  Public ReadOnly Property Cancel As Boolean
    Get
      Return DialogResult.GetValueOrDefault() = False
    End Get
  End Property

  Private Sub Evt_Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      colAnzeigen.Visibility = If(VM.AnzeigenSpalteAnzeigen, Visibility.Visible, Visibility.Collapsed)
      VM.LoadMailFoldersAsync()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Evt_btnAlleAbwaehlen_Click(sender As Object, e As RoutedEventArgs) Handles btnAlleAbwaehlen.Click
    VM.DeselectAll()
  End Sub

  Private Sub Evt_btnSpeichern_Click(sender As Object, e As RoutedEventArgs) Handles btnSpeichern.Click
    grdMailFolders.CommitEdit()
    If VM.SaveMailFolders() Then
      DialogResult = True
    End If
  End Sub

End Class

End Namespace
