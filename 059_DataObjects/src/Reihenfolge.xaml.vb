' Shows AppSettings.Lohnarten in a list when the window loads. On OK, SetReihenfolge numbers the
' items in their current list order, and the same collection is then passed to
' PlanData.ProjektData.UpdateLohnartenReihenfolge. Any other button only closes the window, and
' errors are shown through CdMsgBox.ShowErr.
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports WPControls.Windows.Helper

Public Class Reihenfolge

    Private Sub Event_Reihenfolge_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub InitControls()
        Try
            radlstLohnarten.ItemsSource = AppSettings.Lohnarten
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any sender other than radbtnOK closes the window without numbering or saving.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                ' Numbering runs before the update, so the values handed over match the list's
                ' current order.
                SetReihenfolge()
                PlanData.ProjektData.UpdateLohnartenReihenfolge(radlstLohnarten.ItemsSource)
            End If
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub SetReihenfolge()
        Try
            ' Numbering starts at 1: the first item gets 1 and the third gets 3.
            Dim rfolge As Integer = 0
            For Each l As DataObjectLohnart In radlstLohnarten.ItemsSource
                rfolge += 1
                l.Reihenfolge = rfolge
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
