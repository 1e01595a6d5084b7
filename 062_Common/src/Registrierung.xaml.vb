' Code-behind for a WPF dialog that takes an unlock code; the confirm button is usable only while
' the code box has non-whitespace text, and Cancel tells the caller whether the dialog was
' confirmed.
Imports System.Windows

Partial Public Class Registrierung
    Public Property Cancel As Boolean

    Private Sub btnFreischaltenCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnFreischalten.Click, btnAbbrechen.Click
        If sender Is btnFreischalten Then
            Me.Cancel = False
        Else
            Me.Cancel = True
        End If
        Me.Close()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Defaults to True, so closing the window any other way still counts as cancelled.
        Me.Cancel = True
    End Sub

    Private Sub txtFreischaltCode_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtFreischaltCode.KeyDown
    End Sub

    Private Sub txtFreischaltCode_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtFreischaltCode.TextChanged
        ' Trimming means text made only of spaces keeps the confirm button disabled.
        If Me.txtFreischaltCode.Text.Trim().Length > 0 Then
            Me.btnFreischalten.IsEnabled = True
        Else
            Me.btnFreischalten.IsEnabled = False
        End If
    End Sub

End Class
