' A window that records which of its three buttons was clicked as a DialogResultValue and then
' closes itself.
Imports System.Windows

Public Class WochenplanCopyOrMove
    Public Enum DialogResultValue
        Cancel
        PlanungMove
        PlanungCopy
    End Enum
    ''' <summary>
    ''' Holds a DialogResultValue as an Integer. It starts at 0, which equals Cancel, so closing the
    ''' window without a button reads as Cancel.
    ''' </summary>
    Public Property DialogResult As Integer

    Private Sub Event_radbtnMove_Copy_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnMove.Click, radbtnCopy.Click, radbtnCancel.Click
        Try

            ' Select Case True picks the branch by comparing sender to each button by reference.
            Select Case True
                Case sender Is radbtnCancel
                    _DialogResult = DialogResultValue.Cancel
                Case sender Is radbtnMove
                    _DialogResult = DialogResultValue.PlanungMove
                Case sender Is radbtnCopy
                    _DialogResult = DialogResultValue.PlanungCopy
            End Select

            Close()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_WochenplanCopyOrMove_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    End Sub
End Class
