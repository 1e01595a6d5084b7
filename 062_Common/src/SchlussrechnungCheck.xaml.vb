' Once its content is rendered, this window collects past, activated, non-repair projects from
' AppSettings.ProjektAuswahl. It passes them to BZPData.ProjektData.CheckProjekteSchlussRechnung
' and shows them in a grid sorted by Aktiviert and then by project number.
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.Dialogs

''' <summary>
''' Interaction logic for SchlussRechnungCheck.xaml
''' </summary>
Public Class SchlussRechnungCheck

    Private Sub Event_SchlussRechnungCheck_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = Cursors.Wait
            Call InitControls()
            Call CheckProjekteSchlussRechnung()

            Me.Cursor = Nothing
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Public Sub InitControls()
        Try

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub CheckProjekteSchlussRechnung()
        Try
            Dim listP As New List(Of DataObjects.ProjektAuswahl)

            'Aktivierte Projekte 
            For Each item In AppSettings.ProjektAuswahl
                ' A project qualifies when its last phase date is before today, at least one phase
                ' date differs from the fixed literal date, it is activated and it is not a
                ' repair. A project whose two dates both equal that literal is skipped even if it
                ' is past.
                If item.BauphaseLast < Date.Today AndAlso (item.BauphaseFirst <> #1/1/2000# Or
                    item.BauphaseLast <> #1/1/2000#) AndAlso item.Aktiviert = True AndAlso item.Reparatur = False Then

                    ' Only four fields are copied into new objects, so the grid binds to these new
                    ' instances rather than to the entries in AppSettings.
                    listP.Add(New DataObjects.ProjektAuswahl With {.PrjNr = item.PrjNr,
                                                           .Suchbegriff = item.Suchbegriff,
                                                           .BauphaseFirst = item.BauphaseFirst,
                                                           .BauphaseLast = item.BauphaseLast})

                End If
            Next

            If listP.Count = 0 Then
                MessageBox.Show("es liegen keine Projekte zur Prüfung vor.", "Rechnungen prüfen... ", MessageBoxButton.OK, MessageBoxImage.Information)
                ' Exit Sub still runs the Finally block, so the info text and the cursor are reset
                ' on this path too.
                Exit Sub
            End If

            Call BZPData.ProjektData.CheckProjekteSchlussRechnung(listP)

            'make sortable by aktiviert - nicht aktiviert
            listP.Sort(AddressOf SortProjekteByAktiviert)

            Me.radgrdProjekte.ItemsSource = listP

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.txbInfo.Text = ""
            Me.Cursor = Nothing

        End Try
    End Sub

    Public Shared Function SortProjekteByAktiviert(item1 As DataObjects.ProjektAuswahl, item2 As DataObjects.ProjektAuswahl) As Integer
        Try
            ' Boolean.CompareTo puts False before True. When the flags are equal the comparison
            ' falls back to PrjNr, so two activated projects sort by their number.
            Dim result As Integer = item1.Aktiviert.CompareTo(item2.Aktiviert)
            If result = 0 Then
                result = item1.PrjNr.CompareTo(item2.PrjNr)
            End If
            Return result
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Function

    Private Sub Event_radbtnSchliessen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSchliessen.Click
        Me.Close()
    End Sub

End Class
