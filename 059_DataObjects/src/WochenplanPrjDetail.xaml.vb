' A window whose only code closes it from a click handler.
Imports System.Windows

Public Class WochenplanPrjDetail

    Private Sub Event_radbtnClose_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub
End Class
