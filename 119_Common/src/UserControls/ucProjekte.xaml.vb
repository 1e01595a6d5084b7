Imports Events

Namespace UserControls
    ''' <summary>
    ''' The projects and repairs of the tile PrjRep (MainWindow binds the grid to AppSettings.ProjekteDataContext).
    ''' The main window deletes the reminders this control asks for.
    ''' </summary>
    Partial Public Class ucProjekte

        Public Event RequestErinnerungenLoeschen As EventHandler(Of RequestErinnerungenLoeschenEventArgs)

        Private Sub Event_ErinnerungenLoeschen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                RaiseEvent RequestErinnerungenLoeschen(Me, New RequestErinnerungenLoeschenEventArgs(False))
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

    End Class
End Namespace
