' Shows a protocol list in a closable window and copies all entries to the clipboard as text,
' reporting any failure in an error dialog.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

Public Class ProtokollAnsicht

#Region "Events"

   Private Sub Event_radbtnClose_Click(sender As Object, e As RoutedEventArgs) Handles radbtnClose.Click
      Me.Close()
   End Sub

   Private Sub Event_hypClipBoard_Click(sender As Object, e As RoutedEventArgs) Handles hypClipBoard.Click
      Dim sText As String = String.Empty

      Try
         ' Alle Suchtreffer durchlaufen
         For Each lbi As RadListBoxItem In Me.radlstProtokoll.Items
            ' Each entry ends with a CR LF pair, so the copied text also ends with a line break.
            sText &= CStr(lbi.Content) & vbCrLf
         Next

         ' Ergebnisse in die Zwischenablage kopieren 
         Windows.Clipboard.SetData(DataFormats.Text, sText)

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

#End Region

End Class
