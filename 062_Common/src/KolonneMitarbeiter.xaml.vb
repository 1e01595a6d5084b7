' A dialog for assigning each Mitarbeiter to a Kolonne in a grid with a lookup column.
' InitControls builds a Kolonne list with a "keine Kolonne" entry at position 0 and numbers each
' entry's Index by its position. It then sets every Mitarbeiter's ListIndexKolonne from
' AppSettings.KolonnenMitarbeiter. OK turns the non-zero list positions back into a new
' KolonnenMitarbeiter list and saves it with SetDataKolonneMitarbeiter. Reset clears and saves the
' assignments at once, without waiting for OK.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports BZPData.ProjektData
Imports DataObjects
Partial Public Class KolonneMitarbeiter

    Private Sub KolonneMitarbeiter_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Try
            InitControls()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:KolonneMitarbeiter.KolonneMitarbeiter_ContentRendered()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub InitControls()
        Try
            With radgrdMitarbeiter
                ' A new list is built so the placeholder can be inserted at the front without
                ' inserting it into AppSettings.Kolonnen.
                Dim lstKolonnen As List(Of DataObjects.Kolonne) = New List(Of DataObjects.Kolonne)
                lstKolonnen.AddRange(AppSettings.Kolonnen)
                lstKolonnen.Insert(0, New DataObjects.Kolonne() With {.KO_Index = 0,
                                   .Bezeichnung = "keine Kolonne",
                                   .KurzBezeichnung = String.Empty})
                ' Index becomes the position in lstKolonnen, and ListIndexKolonne stores that
                ' position. With two Kolonnen, the placeholder gets 0, the first 1 and the second
                ' 2. The OK handler indexes the list directly with this value.
                Dim iIdx As Integer = 0
                For Each kol As DataObjects.Kolonne In lstKolonnen
                    kol.Index = iIdx
                    iIdx = iIdx + 1
                Next
                radgrdcolKolonnen.ItemsSource = lstKolonnen
                For Each ma As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                    ' Defaults to the placeholder. It stays 0 when no assignment matches the
                    ' Nummer, when the stored KO_Index is 0, or when no listed Kolonne has that
                    ' KO_Index.
                    ma.ListIndexKolonne = 0
                    Dim curKolMi = AppSettings.KolonnenMitarbeiter.Find(Function(fc) fc.Nummer = ma.Nummer)
                    If Not IsNothing(curKolMi) Then
                        Dim curKolIdx As Integer = curKolMi.KO_Index
                        If curKolIdx > 0 Then
                            ' The stored KO_Index is translated into the list position. A saved
                            ' KO_Index of 7 that sits second in AppSettings.Kolonnen yields
                            ' ListIndexKolonne 2.
                            Dim curKol = lstKolonnen.Find(Function(fc) fc.KO_Index = curKolIdx)
                            If Not IsNothing(curKol) Then
                                ma.ListIndexKolonne = curKol.Index
                            End If
                        End If
                    End If
                Next
                ' The grid edits these Mitarbeiter objects themselves. Leaving without OK does not
                ' undo changed ListIndexKolonne values, but the next InitControls recomputes them
                ' from KolonnenMitarbeiter.
                .ItemsSource = AppSettings.Mitarbeiter
            End With
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:KolonneMitarbeiter.InitControls()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
    Private Sub Event_radbtnExit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:KolonneMitarbeiter.Event_radbtnExit_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                Dim lstKolMi As List(Of DataObjects.KolonneMitarbeiter) = New List(Of DataObjects.KolonneMitarbeiter)

                ' Both casts assume the ItemsSource lists that InitControls assigned.
                Dim lstKolonnen = CType(radgrdcolKolonnen.ItemsSource, List(Of DataObjects.Kolonne))
                For Each ma As DataObjects.Mitarbeiter In CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.Mitarbeiter))
                    Dim luKolIdx As Integer = ma.ListIndexKolonne
                    ' Position 0 is "keine Kolonne", so unassigned Mitarbeiter produce no entry.
                    If luKolIdx > 0 Then
                        Dim curKol = lstKolonnen(luKolIdx)
                        lstKolMi.Add(New DataObjects.KolonneMitarbeiter() With {.Bezeichnung = curKol.Bezeichnung,
                                         .KurzBezeichnung = curKol.KurzBezeichnung,
                                         .KO_Index = curKol.KO_Index,
                                         .Nummer = ma.Nummer,
                                         .Name1 = ma.Name1})
                    End If
                Next
                ' Replaces the whole assignment list, then saves it. Entries for Mitarbeiter not
                ' shown in the grid are dropped.
                AppSettings.KolonnenMitarbeiter = lstKolMi
                BZPData.ProjektData.SetDataKolonneMitarbeiter()
            End If

            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:KolonneMitarbeiter.Event_radbtnOKCancel_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub Event_hypReset_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim res As MessageBoxResult = MessageBox.Show("Wollen Sie alle Zuordnungen (Mitarbeiter > Kolonne) zurücksetzen?",
                            "Zuordnungen löschen...",
                            MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res = MessageBoxResult.Yes Then
                ' Saved immediately. Zeroing ListIndexKolonne and calling Rebind makes the grid
                ' show "keine Kolonne" for everyone.
                AppSettings.KolonnenMitarbeiter = New List(Of DataObjects.KolonneMitarbeiter)
                BZPData.ProjektData.SetDataKolonneMitarbeiter()
                AppSettings.Mitarbeiter.ForEach(Sub(fc)
                                                    fc.ListIndexKolonne = 0
                                                End Sub)
                radgrdMitarbeiter.Rebind()
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:KolonneMitarbeiter.Event_hypReset_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
