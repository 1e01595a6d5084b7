' On first render, focuses and selects the file-name box so that typing replaces the name. Enter
' then acts like Tab and moves focus on, except on buttons and on multi-line text boxes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports Telerik.Windows.Controls

Namespace Windows
Public Class DocSpeichern


    ''' <summary>
    ''' ContentRendered fires after the window is shown, when the text box can take focus.
    ''' </summary>
    Private Sub Evt_DocSpeichern_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            txtDateiName.Focus()
            txtDateiName.SelectAll()
        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub Evt_DocSpeichern_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        Try

            If e.Key = Key.Enter Then
                Dim uiCurrentElement As UIElement = TryCast(e.OriginalSource, UIElement)
                ' Only a TextBox with AcceptsReturn keeps Enter for a line break; a single-line
                ' box yields False, so Enter moves on.
                Dim v_bControlIsTextbox As Boolean = If(IsNothing(TryCast(e.OriginalSource, TextBox)), False, DirectCast(e.OriginalSource, TextBox).AcceptsReturn)
                ' Buttons keep Enter, so pressing it there still triggers them.
                Dim v_bControlIsButton As Boolean = If(IsNothing(TryCast(e.OriginalSource, Button)), False, True)

                ' Setting e.Handled stops the Enter from reaching the element after focus moves.
                ' VB's non-short-circuit And evaluates all three parts, which is harmless because
                ' they are plain values.
                If Not IsNothing(uiCurrentElement) And Not v_bControlIsTextbox And Not v_bControlIsButton Then
                    e.Handled = True
                    uiCurrentElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


End Class
End Namespace
