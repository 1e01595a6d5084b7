' Lets the user choose which correction applies, either total hours or arrival and leave times, or
' cancel. One shared click handler stores that choice in DialogResult as a DialogResultValue code
' and closes the window, so the caller reads DialogResult after the window has closed.
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports Telerik.Windows.Controls

Public Class KorrekturKommtGehtZeit

    Public Property DialogResult As Integer

    ''' <summary>
    ''' Cancel is 0, so an untouched DialogResult also reads as Cancel.
    ''' </summary>
    Public Enum DialogResultValue As Integer
        Cancel
        StundenGesamtChanged
        KommtGehtChanged
    End Enum

    Private Sub Event_radbtnStunden_KommtGeht_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnStunden.Click, radbtnKommtGeht.Click, radbtnCancel.Click
        Try
            ' Select Case True runs the first case whose identity test holds, and a sender
            ' matching no case leaves DialogResult unchanged but still closes.
            Select Case True
                Case sender Is radbtnCancel
                    Me.DialogResult = DialogResultValue.Cancel
                Case sender Is radbtnStunden
                    Me.DialogResult = DialogResultValue.StundenGesamtChanged
                Case sender Is radbtnKommtGeht
                    Me.DialogResult = DialogResultValue.KommtGehtChanged
            End Select
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_KorrekturKommtGehtZeit_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

    End Sub

End Class
