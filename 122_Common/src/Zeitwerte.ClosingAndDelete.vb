' Handles closing the window and deleting a single time entry. Closing checks the view model for
' unsaved changes and lets the user save, discard or stay. Deletion clears the grid selection and
' passes the entry, with a removal callback, to ZeitwertAktualisieren.
Imports Common.VB.Interfaces
Imports Common.VB.Support
Imports Common.VB.Dialogs
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.DataAccess
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Partial Public Class Zeitwerte
    Inherits System.Windows.Window
    Implements IViewStateManagerClient


    Private Sub Zeitwerte_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim ÄnderungenGeprüft As Boolean
        Dim btn As MessageBoxResult

        Try
            ' Without unsaved changes the window closes with no prompt.
            If VM.IsDirty Then
                btn = MessageBox.Show("Wollen Sie die Änderungen speichern?", "Änderungen speichern?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                If btn = MessageBoxResult.Cancel Then
                    ' Cancel keeps the window open; No falls through, so the window closes without
                    ' saving.
                    e.Cancel = True
                Else
                    ' Yes - Änderungen speichern
                    If btn = MessageBoxResult.Yes Then
                        ÄnderungenGeprüft = ZeitwerteSpeichern(_ProtokollEintrag)
                        ' The info text is set only when ZeitwerteSpeichern returns True.
                        If ÄnderungenGeprüft Then
                            ControlFunctions.SetInfoText("Die aktuellen Änderungen der Arbeitszeiten wurden gespeichert.")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception during the check or the save keeps the window open, then shows the
            ' error.
            e.Cancel = True
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub ZeitwertLöschen(pZeitwert As ViewModels.ZeitwertViewModel)
        radgrdZeitwerte.SelectedItem = Nothing

        ' Removal from VM.Zeitwerte is handed over as a callback rather than done here directly.
        ZeitwertAktualisieren(pZeitwert, Sub(z As ViewModels.ZeitwertViewModel)
                                             VM.Zeitwerte.Remove(z)
                                         End Sub)
    End Sub

End Class
