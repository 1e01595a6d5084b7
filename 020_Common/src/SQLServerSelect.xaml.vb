' Lets the user pick an entry in a server combo box and reports through Cancel whether the dialog
' closed via OK.
Imports System.Windows
Imports Common.VB.Dialogs

Partial Public Class SQLServerSelect

    ''' <summary>
    ''' Starts True, so closing the window without OK still reads as cancelled.
    ''' </summary>
    Public Property Cancel As Boolean = True

    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                _Cancel = False
            Else
                _Cancel = True
            End If
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboSQLServer_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles radcboSQLServer.SelectionChanged
        Try
            ' Selecting index 0 disables OK; any other index enables it.
            If Me.radcboSQLServer.SelectedIndex = 0 Then
                Me.radbtnOK.IsEnabled = False
            Else
                Me.radbtnOK.IsEnabled = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
