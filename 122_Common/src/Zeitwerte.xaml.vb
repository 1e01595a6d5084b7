' Code-behind for a window that lists time entries (Zeitwerte) held by a lazily created view
' model. The entries can be marked and deleted, and employees can be selected in three grids.
' Every handler catches its own exceptions and reports them through CdMsgBox.ShowErr, so a failure
' never escapes into WPF. The VM property creates the shared view model on first use. The employee
' selection list reads that view model's entries once and then caches the result.
Imports System.Windows
Imports System.Windows.Controls
Imports EvdaVel.ServiceClient.ViewModels.Abgleich
Imports EvdaVel.Shared.Data
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports ViewModels
Imports SelectionChangedEventArgs = Telerik.Windows.Controls.SelectionChangedEventArgs

''' <summary>
''' Interaction logic for Zeitwerte.xaml
''' </summary>
Partial Public Class Zeitwerte
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

#Region "Properties"
    Private _MitarbeiterAuswahlListe As List(Of MitarbeiterAuswahlViewModel)
    Private _Projekte As List(Of DataObjects.Projekt)
    Private _ProjektSelected As DataObjects.Projekt

    Public Property ImportStarted As Boolean

    Public Property IsContentRendered As Boolean

    Public Property ItemsSource As List(Of Common.VB.Data.Entities.Zeitwert)

    Private ReadOnly Property MitarbeiterAuswahlListe As List(Of MitarbeiterAuswahlViewModel)
        Get
            ' Built once and cached, so entries added to VM.Zeitwerte later are not reflected in
            ' this list.
            If IsNothing(Me._MitarbeiterAuswahlListe) Then
                Me._MitarbeiterAuswahlListe = New List(Of MitarbeiterAuswahlViewModel)
                ' This keeps employees who already have entries out of the list. For example,
                ' entries for numbers 5, 5 and 7 give {5, 7}, so from staff 5, 7 and 9 only 9 is
                ' offered.
                Dim lstMaNrBereitsVorhanden = VM.Zeitwerte.Select(Function(zw) zw.MitarbeiterNr).Distinct().ToList()

                For Each ma In AppSettings.MitarbeiterStamm.Where(Function(m) Not lstMaNrBereitsVorhanden.Contains(m.Nummer))
                    Dim einMA = New MitarbeiterAuswahlViewModel(ma)
                    Me._MitarbeiterAuswahlListe.Add(einMA)
                Next
            End If

            Return Me._MitarbeiterAuswahlListe
        End Get
    End Property

    Public Property ProtokollEintrag As String

#End Region

#Region "Member"
    Private ReadOnly Property VM As ZeitwerteViewModel
        Get
            ' Lazy creation means every member that touches VM shares one ZeitwerteViewModel
            ' instance for the window's lifetime.
            If IsNothing(Me._VM) Then
                Me._VM = New ZeitwerteViewModel
            End If

            Return Me._VM
        End Get
    End Property

    Private _VM As ZeitwerteViewModel
#End Region

#Region "Public method"

#End Region

#Region "Event handler"
    Private Sub Evt_chkMarkierung_Click(sender As Object, e As RoutedEventArgs) Handles chkMarkierung.Click
        Dim bolCheck As Boolean

        Try
            ' IsChecked is nullable, and an indeterminate (Nothing) state compares to Nothing and
            ' ends up as False here, so it unmarks all entries.
            bolCheck = CType(sender, CheckBox).IsChecked = True

            For Each AbrNr In Me.VM.Zeitwerte
                AbrNr.Import = bolCheck
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves three "select all" checkboxes and tells them apart by reference identity
    ''' with the named controls.
    ''' </summary>
    Private Sub Evt_chkSelectAllMitarbeiterZeitenLohnartProjekt_Checked(sender As Object, e As RoutedEventArgs)
        Dim bolCheck As Boolean

        Try
            If TypeOf sender Is CheckBox Then
                ' Convert.ToBoolean on a null IsChecked yields False, matching the click handler
                ' above.
                bolCheck = Convert.ToBoolean(CType(sender, CheckBox).IsChecked)

                If CType(sender, CheckBox) Is Me.chkSelectAllMitarbeiterZeiten Then
                    ' The cast requires the grid to be bound to a List(Of
                    ' MitarbeiterAuswahlViewModel). Any other or null ItemsSource throws, and the
                    ' Catch below reports it.
                    CType(Me.radgrdZeiten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(ma) ma.IsSelected = bolCheck)
                ElseIf CType(sender, CheckBox) Is Me.chkSelectAllMitarbeiterLohnart Then
                    CType(Me.radgrdLohnarten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(ma) ma.IsSelected = bolCheck)
                ElseIf CType(sender, CheckBox) Is Me.chkSelectAllMitarbeiterProjekt Then
                    CType(Me.radgrdProjekt.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(ma) ma.IsSelected = bolCheck)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_imgSuchbegriffLöschen_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        Try
            With Me.txtSuchbegriff
                .Text = String.Empty
                ' Clearing the search text also drops the employee grid's selection, so neither
                ' keeps a stale choice.
                Me.radgrdMitarbeiter.SelectedItems.Clear()
                .Focus()
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


    Private Sub Evt_radbtnDelete_Click(sender As Object, e As RoutedEventArgs) Handles radbtnDelete.Click
        Dim lst As List(Of ViewModels.ZeitwertViewModel)
        Dim strMsgText As String

        Try
            ' The marked entries are gathered into a separate list, so the delete loop below does
            ' not enumerate VM.Zeitwerte itself.
            lst = Me.VM.Zeitwerte.ToList().FindAll(Function(fc) fc.Import)

            If lst.Count = 0 Then
                MessageBox.Show("Sie haben keine Einträge zum Löschen ausgewählt.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            strMsgText = String.Empty
            ' Only the message wording varies with the count. One entry gives "1 Datensatz" and
            ' three give "3 Datensätze".
            If lst.Count = 1 Then
                strMsgText = "Wollen Sie den markierten Eintrag (" & lst.Count.ToString() & " Datensatz) jetzt löschen?"
            Else
                strMsgText = "Wollen Sie die markierten Einträge (" & lst.Count.ToString() & " Datensätze) jetzt löschen?"
            End If

            ' Any answer other than Yes, including closing the dialog, aborts without deleting
            ' anything.
            If MessageBox.Show(strMsgText, "Einträge löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                Exit Sub
            End If

            ' If one deletion throws, the remaining entries are skipped and the error is shown.
            For Each entry In lst
                Me.ZeitwertLöschen(entry)
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radbtnGroupInfo_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim viewer As New DokuViewer With {.DocumentSource = "PhotoAppSynchro;component/Resources/AnleitungGruppierung.pdf", .Title = "Infos Gruppierung", .Height = 800, .Width = 1000}
            viewer.Show()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
#End Region

#Region "Interface implementation"
    Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' FindResource throws if no resource keyed "VSM" is reachable from this window.
            Return CType(Me.FindResource("VSM"), ViewStateManager.ViewStateManager)
        End Get
    End Property
#End Region

End Class
