' Swaps between a plain-text box and a password box to show or hide the entry. It focuses
' whichever box is visible and then sends Ctrl+End to put the caret at the end.
Imports System.Windows

Namespace Windows
Public Class PasswortEingabe

    Private Sub btnShowHideUnlockCode_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' Each box flips its own current visibility. This alternates cleanly only while
            ' exactly one of the two starts out visible.
            Me.txtPasswort.Visibility = If(Me.txtPasswort.IsVisible, Visibility.Collapsed, Visibility.Visible)
            Me.pwdPasswort.Visibility = If(Me.pwdPasswort.IsVisible, Visibility.Collapsed, Visibility.Visible)

            If Me.txtPasswort.IsVisible Then
                Me.txtPasswort.Focus()
            End If

            If Me.pwdPasswort.IsVisible Then
                Me.pwdPasswort.Focus()
            End If

            ' SendWait sends the keystroke to the active window, where it reaches the box that
            ' just received focus.
            System.Windows.Forms.SendKeys.SendWait("^{END}")
        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub


End Class
End Namespace
