' Dialog holding a code text box and two buttons, btnFreischalten and btnAbbrechen. After it
' closes, the caller reads Cancel to learn which button was used.
Imports Common.VB.Dialogs
Imports WPControls.Windows.Helper

Public Class Registrierung

    ''' <summary>
    ''' Starts as True, so closing the window without either button counts as cancelled.
    ''' </summary>
    Public Property Cancel As Boolean = True

    ''' <summary>
    ''' Both buttons share this handler, and sender decides the result before the window closes.
    ''' </summary>
    Private Sub btnFreischaltenCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnFreischalten.Click, btnAbbrechen.Click
        If sender Is btnFreischalten Then
            Cancel = False
        Else
            Cancel = True
        End If
        Close()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub txtFreischaltCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFreischaltCode.KeyDown
    End Sub

    Private Sub txtFreischaltCode_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFreischaltCode.TextChanged
        ' Trimming keeps whitespace-only input from enabling the button; "  " trims to length 0.
        If txtFreischaltCode.Text.Trim.Length > 0 Then
            btnFreischalten.IsEnabled = True
        Else
            btnFreischalten.IsEnabled = False
        End If
    End Sub
End Class
