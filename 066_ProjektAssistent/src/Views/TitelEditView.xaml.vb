' Lets Enter move keyboard focus to the next focusable control in the edit view. Enter is left
' alone when it comes from a TextBox that accepts returns or from a Button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Views
    Public Class TitelEditView
        Inherits ViewBase

        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()

        End Sub

        Private Sub TitelEditView_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

            Try
                MyBase.OnPreviewKeyDown(e)

                If e.Key = Key.Enter Then
                    Dim pElement As UIElement = TryCast(e.OriginalSource, UIElement)
                    ' A TextBox with AcceptsReturn needs Enter for new lines, and a Button needs
                    ' it to click, so focus is not moved away from either.
                    Dim pInTextBox As Boolean = Not IsNothing(TryCast(e.OriginalSource, TextBox)) AndAlso DirectCast(e.OriginalSource, TextBox).AcceptsReturn
                    Dim pInButton As Boolean = Not IsNothing(TryCast(e.OriginalSource, Button))
                    If Not IsNothing(pElement) And Not pInTextBox And Not pInButton Then
                        e.Handled = True
                        pElement.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                    End If
                End If


            Catch ex As Exception
                Classes.DialogService.Instance.ShowErr(ex)

            End Try

        End Sub

    End Class
End Namespace
