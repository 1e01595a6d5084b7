' Builds and shows, for a WPF view, the list of projects whose order confirmation has been printed
' but which have neither actual hours nor wage entries yet, and can export that grid. GetData
' fills the shared AppSettings.AuftragBestand list, and SetItemSource then binds it to the grid.
' The OK button and the external Main.SetProjekteAuftragBestand event both run that same pair of
' calls. Closing either filter combo, or a Main.MandantenWechsel event, unbinds the grid, so the
' export button finds no data until the list is fetched again.
Imports System.Windows.Controls.Primitives
Imports System.Xaml
Imports Classes.DataClasses
Imports Common.VB.Dialogs
Imports System.Windows
Imports Telerik.Windows.Controls

Public Class AuftragBestand

   Public Sub New()
      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()
      ' Attached once per instance in the constructor, so unlike the MandantenWechsel handler it
      ' is not detached in Unloaded.
      AddHandler Main.SetProjekteAuftragBestand, AddressOf RefreshData
   End Sub

   Private Sub Event_AuftragBestand_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         ' Each Loaded attaches Initialize to MandantenWechsel again, and each Unloaded detaches
         ' it, which keeps the two events paired.
         InitControls()
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_AuftragBestand_UnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
      Try
         RemoveHandler Main.MandantenWechsel, AddressOf Initialize
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_radbtnExport_Click(sender As Object, e As RoutedEventArgs)
      Try
         ' The grid source is checked because ClearContent and Initialize set it to Nothing, and
         ' GetData may bind an empty list.
         If TypeOf sender Is RadButton Then
            ' prüfen, ob eine Datenbasis vorliegt
            If IsNothing(radgrdAuftragBestand.ItemsSource) OrElse
               CType(radgrdAuftragBestand.ItemsSource, List(Of Classes.DataClasses.AuftragBestand)).Count = 0 Then
               CdMsgBox.ShowMsg("Es liegen keine Daten für den (Excel-)Datenexport vor." & vbCrLf & "Bitte rufen Sie zunächst die gewünschten Daten ab und versuchen es anschließend erneut.",
                                "keine Daten für den Export...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
               Exit Sub
            End If
            ' jetzt wird exportiert
            Dim success As Boolean = Classes.ExportDataGrid.Export(radgrdAuftragBestand, False, True, False, True)
            ' Only a successful export is confirmed here; a False result shows nothing.
            If success Then
               CdMsgBox.ShowMsg("Der Export wurde erfolgreich abgeschlossen.", "Export-Info...", MessageBoxButton.OK,
                                MessageBoxImage.Information, MessageBoxResult.None)
            End If
         End If
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs)
      Try
         GetData()
         ' SetItemSource(False) binds whatever list GetData left behind, including an empty one
         ' after a load error.
         SetItemSource(False)
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_radcboBauleiterProjektart_DropDownClosed(sender As Object, e As EventArgs) _
      Handles radcboBauleiter.DropDownClosed, radcboProjektart.DropDownClosed
      Try
         ' A changed Bauleiter or Projektart choice makes the shown grid out of date, so it is
         ' unbound until OK is pressed again.
         ClearContent()
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_raddrpInfo_DropDownOpening(sender As Object, e As RoutedEventArgs)
      Try
         txbInfo.Text = "es werden Projekte berücksichtigt mit:" & vbCrLf &
                        "Status = Auftragsbestätigung."
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

#Region "Methoden"
   Private Sub ClearContent()
      Try
         ' SetItemSource(True) also rebinds both combos before clearing the grid.
         SetItemSource(True)
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub GetData()
      Try
         ' The shared list is replaced at the start, so every early exit below leaves either an
         ' empty list or the demo data.
         AppSettings.AuftragBestand = New List(Of Classes.DataClasses.AuftragBestand)
         ' Demo mode returns before the combo filters and the empty-result message, so demo rows
         ' are never filtered.
         If AppSettings.DemoModus.GetValueOrDefault Then
            GetDataDemo()
            Exit Sub
         End If
         ' die Projekte vom Status Auftragsbestätigung (Einzeichnen Lohn+Material) werden ermittelt
         ' aus InfoSys wird die Summe Material aus Auftrag, Summe Auftrag aus Soll_Std_Projekt Ist_Std_Projekt
         Dim SQL As String = String.Empty
         Dim db As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
         db.Clear()
         Dim RepoProjekte As New PrjVormaskeRepository(Application.DataAccess)
         ' abzufragende Stati festlegen
         Dim liste2 As New List(Of String)
         ' The percent signs are SQL LIKE wildcards, so any status that contains this text
         ' matches.
         liste2.Add("%Auftragsbestätigung gedruckt%")
         ' SQL is filled by the repository; a non-empty value after the call is treated as an
         ' error message, not as a query.
         Dim lstPrjVormaske As List(Of PrjVormaske) = RepoProjekte.GetListByStatus(liste2, SQL, Nothing)
         Dim liste As New List(Of String)
         If Not String.IsNullOrEmpty(SQL) Then
            MessageBox.Show("Fehler beim Laden der Projekt-Daten." & vbCrLf & SQL, "Fehlermeldung",
                                MessageBoxButton.OK, MessageBoxImage.Error)
            AppSettings.AuftragBestand = New List(Of Classes.DataClasses.AuftragBestand)
            Exit Sub
         ElseIf lstPrjVormaske.Count > 0 Then
            For Each item As PrjVormaske In lstPrjVormaske
               ' liste keeps every matching project number, and it is not narrowed by the combo
               ' filters below; the later queries use it in full.
               liste.Add(item.PrjRepNr)
               Dim s As String = item.Status
               AppSettings.AuftragBestand.Add(New Classes.DataClasses.AuftragBestand With {
                                              .PrjNr = item.PrjRepNr,
                                              .Reparatur = False,
                                              .Suchbegriff = item.Suchbegriff,
                                              .Bauleiter = item.Sachbearbeiter,
                                              .Projektart = item.Projektart
                                              })
            Next
         End If

         If AppSettings.AuftragBestand.Count > 0 Then
            ' Index 0 is not treated as a filter choice, so only a later entry restricts the list.
            If radcboBauleiter.SelectedIndex > 0 Then
               Dim bl As String = radcboBauleiter.SelectedItem.ToString
               AppSettings.AuftragBestand = AppSettings.AuftragBestand.FindAll(Function(fc) fc.Bauleiter = bl)
            End If
         End If

         If AppSettings.AuftragBestand.Count > 0 Then
            If radcboProjektart.SelectedIndex > 0 Then
               Dim pa As String = radcboProjektart.SelectedItem.ToString
               AppSettings.AuftragBestand = AppSettings.AuftragBestand.FindAll(Function(fc) fc.Projektart = pa)
            End If
         End If

         If AppSettings.AuftragBestand.Count > 0 Then
            Dim projekte As List(Of Projektergebnis) = Nothing
            Dim RepoPrj As New ProjektergebnisRepository(Application.DataAccess)
            ' The SQL text is empty here because any earlier error has already exited, so a
            ' non-empty value can only come from this call.
            projekte = RepoPrj.GetByPrjNrList(liste, SQL)
            If Not String.IsNullOrEmpty(SQL) Then
               MessageBox.Show("Fehler beim Laden der Projekt-Daten." & vbCrLf & SQL, "Fehlermeldung",
                                   MessageBoxButton.OK, MessageBoxImage.Error)
               AppSettings.AuftragBestand = New List(Of Classes.DataClasses.AuftragBestand)
               Exit Sub
            End If
            ' Nothing without an error means no project has a result row yet.
            For Each p As Projektergebnis In If(projekte, New List(Of Projektergebnis))
               ' das entsprechende Element aufsuchen
               Dim item As Classes.DataClasses.AuftragBestand = AppSettings.AuftragBestand.Find(Function(fc) fc.PrjNr = p.PrjNr)
               If Not IsNothing(item) Then
                  item.StundenSoll = p.Soll_StdProjekt
                  item.StundenIst = p.Ist_StdProjekt
                  item.SummeAuftrag = p.HauptLVWert
                  item.StundenIst = p.Ist_StdProjekt
               End If
            Next
            ' Only projects without booked actual hours remain; a project with no Projektergebnis
            ' row keeps its StundenIst untouched.
            AppSettings.AuftragBestand =
               AppSettings.AuftragBestand.FindAll(Function(fc) fc.StundenIst = 0)
         End If

         If AppSettings.AuftragBestand.Count > 0 Then
            ' in der TblLW werden die Lohnleistungen erfasst
            Dim strWhere As String = " where ("
            ' Parameter names run from 1 upward, matching the keys added to db, which was cleared
            ' at its creation and is used only here.
            Dim i As Integer = 0
            For Each p As String In liste
               i += 1
               strWhere = strWhere & "PrjNr = @PrjNr" & i.ToString & " or "
               db.Add("PrjNr" & i.ToString, p)
            Next
            ' Cuts the trailing " or " (4 characters); for two numbers the result is " where
            ' (PrjNr = @PrjNr1 or PrjNr = @PrjNr2)". liste cannot be empty here, because the
            ' shared list was filled from the same rows.
            strWhere = strWhere.Substring(0, strWhere.Length - 4) & ")"
            Dim lohnwerte As List(Of Nachka_Lohnwert) = Nachka_Lohnwert.GetLohnwerte(
               Application.DataAccess, strWhere, db, "TblLW")
            ' offenbar sind doppelte PrjNr vorhanden, obwohl die Einzeichnung LSt + Mat
            ' eine Verknüpfung von 1:1 in der Tabelle PrjVormaske bedeutet
            For Each p As Nachka_Lohnwert In lohnwerte
               ' Only positive entries among the ten StundenListe values are added, and several
               ' TblLW rows with the same PrjNr add up on one project.
               For i1 As Integer = 0 To 9
                  If p.StundenListe(i1) > 0 Then
                     Dim rep As Classes.DataClasses.AuftragBestand = AppSettings.AuftragBestand.Find(Function(fc) fc.PrjNr = p.PrjNr)
                     If Not IsNothing(rep) Then
                        rep.Lohnwerte += p.StundenListe(i1)
                     End If
                  End If
               Next
            Next
            ' The final list holds only projects that also have no positive wage hours in TblLW.
            AppSettings.AuftragBestand =
               AppSettings.AuftragBestand.FindAll(Function(fc) fc.Lohnwerte = 0)
         End If

         ' The message shows only when this live path ends empty; the caller still binds the empty
         ' list.
         If AppSettings.AuftragBestand.Count = 0 Then
            MessageBox.Show(
               "es liegen aktuell keine Projekte vor.", "ermittle Projekte... ", MessageBoxButton.OK,
               MessageBoxImage.Information)
            Exit Sub
         End If
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub GetDataDemo()
      Try
         ' Demodaten verwenden
         ' Bauleiter einlesen und eines der Bauleiter festlegen
         ' Projektart festlegen
         Dim allBauleiter As New List(Of String) From {
            "", "Bergmann", "Hofer", "Lindner", "Krause", "Neumann"
         }
         AppSettings.AuftragBestand = New List(Of Classes.DataClasses.AuftragBestand)
         ' Project numbers run from 1804001 to 1804015; for example i = 7 gives "1804007",
         ' Projektart "Steildach" and Suchbegriff "Steildach (1804007)".
         For i As Integer = 1 To 15
            Dim strBez As String = String.Empty
            Dim random1 As Integer = DummyData.GetRandom(1, 4)
            Dim random2 As Integer = DummyData.GetRandom(0, 6)
            Select Case i
               Case 1 To 5
                  strBez = "Flachdach"
               Case 6 To 10
                  strBez = "Steildach"
               Case Else
                  strBez = "Fassade"
            End Select
            ' Each Bauleiter is picked by a random index into allBauleiter, whose first entry is
            ' an empty name.
            Dim prjNr As String = "1804" & i.ToString("000")
            AppSettings.AuftragBestand.Add(New Classes.DataClasses.AuftragBestand With {
                                           .PrjNr = "1804" & i.ToString("000"),
                                           .Suchbegriff = strBez & " (" & prjNr & ")",
                                           .Projektart = strBez,
                                           .Bauleiter = allBauleiter(random2),
                                           .SummeAuftrag = DummyData.GetRandom(5000, 50000)
                                           })
            ' Target hours are derived from the order sum at 200 per hour; an order sum of 25000
            ' gives StundenSoll 125.
            AppSettings.AuftragBestand(AppSettings.AuftragBestand.Count - 1).StundenSoll =
                                                                                      Math.Round(
                                                                                         AppSettings.AuftragBestand(
                                                                                            AppSettings.
                                                                                            AuftragBestand.Count - 1).
                                                                                         SummeAuftrag / 200, 2)
         Next
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub InitControls()
      Try
         ' The matching RemoveHandler is in the Unloaded handler.
         AddHandler Main.MandantenWechsel, AddressOf Initialize
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Public Sub SetItemSource(Optional pbolNoBinding As Boolean = False)
      Try
         ' Both combos are rebound on every call, whichever way the grid is set.
         radcboBauleiter.ItemsSource = AppSettings.BauleiterVelvelor
         radcboProjektart.ItemsSource = AppSettings.ProjektartVelvelor
         ' True unbinds the grid, so the export check sees Nothing; False shows the current shared
         ' list.
         If pbolNoBinding Then
            radgrdAuftragBestand.ItemsSource = Nothing
         Else
            radgrdAuftragBestand.ItemsSource = AppSettings.AuftragBestand
         End If
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

#End Region

#Region "Handles"

   Private Sub Initialize(sender As Object, e As EventArgs)
      ' A MandantenWechsel event only clears the grid, and it does not reload the data.
      SetItemSource(True)
   End Sub

   Private Sub RefreshData(sender As Object, e As EventArgs)
      Try
         ' Runs the same steps as the OK button when the external refresh event is raised.
         GetData()
         SetItemSource(False)
      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

#End Region
End Class
