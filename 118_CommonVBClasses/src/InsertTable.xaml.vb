' Code-behind for a dialog that asks for a row count and a column count. OK and Cancel share one
' handler, and OK is accepted only when both number fields hold a value.
Imports System.Windows
Imports Telerik.Windows.Controls

Public Class InsertTable
    ''' <summary>
    ''' Button-Events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radbtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radbtnOK.Click, _
            radbtnAbbrechen.Click
        Try
            ' Exit Sub leaves DialogResult unset, so the dialog stays open for correction.
            If sender Is radbtnOK AndAlso Not radnumZeilen.Value.HasValue Then
                MessageBox.Show("Fehlerhafte Zeilen-Anzahl.", "Fehleingabe...", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            If sender Is radbtnOK AndAlso Not radnumSpalten.Value.HasValue Then
                MessageBox.Show("Fehlerhafte Spalten-Anzahl.", "Fehleingabe...", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' Setting DialogResult closes a window opened with ShowDialog. On a window shown any
            ' other way WPF throws, and the Catch reports that in a message box.
            If sender Is radbtnOK Then
                Me.DialogResult = True
            ElseIf sender Is radbtnAbbrechen Then
                Me.DialogResult = False
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:InsertTable.Event_radbtnOk_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
