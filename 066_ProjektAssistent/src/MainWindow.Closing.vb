' Guards closing of the main window before its view state is stored. A window that already holds
' position XML skips every check. Otherwise closing is blocked while a save runs. The user may
' adopt selected or new positions, and a changed order may be saved asynchronously, after which
' the window closes itself again.
Imports Microsoft.VisualBasic.Strings
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.RadWindow
Imports Telerik.Windows.Documents.Layers
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Messaging
Imports ProjektAssistent.ViewModels
Imports Common.Interfaces
Imports ProjektAssistent.Classes

Partial Public Class MainWindow

Private Async Sub Evt_MainWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
  Try
    ' Non-empty position XML counts as already closed, so all prompts below are skipped.
    Dim mbolClosed As Boolean = Not String.IsNullOrEmpty(VM.ProjektPosXMLText)
    If Not mbolClosed Then
      If VM.IsBusySaving Then
        DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Speichervorgang abgeschlossen ist.", "Hinweis", MsgButton.OK, MsgImage.Information, MsgResult.None)
        e.Cancel = True
        Exit Sub
      End If
      ' The positions prompt appears only while no dialog result has been set.
      If Not DialogResult.HasValue Then
        Dim mlstSelektiert = VM.GetSelektierteEintraege()
        Dim mlstNeu = VM.NeueProjektPosVM.GetListItems()
        If mlstSelektiert.Count > 0 Or mlstNeu.Count > 0 Then
          Dim mstrMsg As String = "Sie haben bereits Positionen ausgewählt."
          mstrMsg &= vbCrLf & vbCrLf & "Möchten Sie diese Positionen beim Schließen übernehmen?"
          Dim mobjResult As MsgResult = DialogService.Instance.ShowMsg(mstrMsg, "Positionen übernehmen", MsgButton.YesNoCancel, MsgImage.Question, MsgResult.None)
          Select Case mobjResult
            Case MsgResult.Yes
              Dim mbolCloseWindow As Boolean = False
              ' Yes adopts the positions through the confirm command, passing False as the
              ' close-window flag, and marks the window closed so the order check is skipped.
              VM.ConfirmCommand.Execute(mbolCloseWindow)
              mbolClosed = True
            Case MsgResult.No
            Case MsgResult.Cancel
              e.Cancel = True
              Exit Sub
          End Select
        End If
      End If
      If Not mbolClosed AndAlso VM.ReihenfolgeGeaendert AndAlso VM.ReihenfolgeSpeichernBestaetigen() Then
        ' Closing is cancelled because the handler cannot wait for the save. The later Close call
        ' raises this event again once the order is saved.
        e.Cancel = True
        Await VM.ReihenfolgeSpeichernAsync()
        Close()
        Exit Sub
      End If
    End If
    ' View state is stored on every path that reaches this line, including the Yes and No answers.
    ViewStateManager.StoreViewState(Me)
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub
End Class
