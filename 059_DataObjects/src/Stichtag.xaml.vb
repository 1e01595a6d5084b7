' Asks for a from/to date range and records in Cancel whether it was confirmed; the window closes
' only through Cancel or a range that passes the check.
Imports Telerik.Windows.Controls
Imports Telerik.Windows
Imports System.Windows

Public Class Stichtag

   Private _Cancel As Boolean = True

   ''' <summary>
   ''' True after Cancel, False after OK with a valid range. Closing the window any other way leaves
   ''' it True.
   ''' </summary>
   Public Property Cancel As Boolean
      Get
         Return _Cancel
      End Get
      Set(value As Boolean)
         _Cancel = value
      End Set
   End Property

   Private Sub Event_radbtnOKCancel_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnCancel.Click
      Try
         If sender Is Me.radbtnOK Then
            Dim dtStichtagVon As DateTime? = Me.raddtpStichtagVon.SelectedDate
            Dim dtStichtagBis As DateTime? = Me.raddtpStichtagBis.SelectedDate
            ' Equal dates pass. If either date is empty, the lifted comparison yields Nothing,
            ' which If treats as False, so the range is accepted.
            If dtStichtagVon > dtStichtagBis Then
               MessageBox.Show("Bitte geben Sie einen gültigen Zeitraum ein.", "prüfe Zeitraum...", MessageBoxButton.OK, MessageBoxImage.Information)
               Me.raddtpStichtagVon.Focus()
               ' Leaving here keeps the window open and Cancel unchanged.
               Exit Sub
            End If
            Me._Cancel = False
         Else
            Me._Cancel = True
         End If
         Me.Close()

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

End Class
