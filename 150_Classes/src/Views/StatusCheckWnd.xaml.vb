' Code-behind for a window that lists StatusCheckItem rows in radgrdStatusCheck and lets the user
' act on each row. Each row button carries the row's UniqueGUID in its Tag. The handlers use it to
' find the row in the grid's ItemsSource, which must be a List(Of StatusCheckItem), and then the
' matching appointment in the shared AppData.Termine list. That appointment is deleted or copied
' to today through ArbAufTerminRepository. The Cancel, RecordsDeleted and RecordsCopiedToday flags
' record what happened, so the opener can read them after the window closes.
Imports System.Windows
Imports CommonPlanBZP
Imports CommonPlanBZP.DataObjects

Namespace Views
Public Class StatusCheckWnd
    Private _bolLoaded As Boolean = False
    Private _datRestoreDate As Date?
    Private _Cancel As Boolean
    Private _RecordsDeleted As Boolean
    Private _RecordsCopiedToday As Boolean

    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property


    Public Property RecordsDeleted As Boolean
        Get
            Return _RecordsDeleted
        End Get
        Set(ByVal value As Boolean)
            _RecordsDeleted = value
        End Set
    End Property


    Public Property RecordsCopiedToday As Boolean
        Get
            Return _RecordsCopiedToday
        End Get
        Set(ByVal value As Boolean)
            _RecordsCopiedToday = value
        End Set
    End Property


    ''' <summary>
    ''' OK and Cancel share this handler, and only the Cancel button sets Cancel, so closing with OK
    ''' leaves it False.
    ''' </summary>
    Private Sub Evt_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        If (sender Is radbtnCancel) Then
            Cancel = True
        End If

        Me.Close()
    End Sub


    ''' <summary>
    ''' Clears any Cancel value set before the window was shown, so it stays False unless the Cancel
    ''' button is clicked.
    ''' </summary>
    Private Sub Evt_StatusCheck_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Cancel = False
        _bolLoaded = True
    End Sub


    Private Sub Evt_radbtnDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The Tag must hold the row's UniqueGUID; a button without a Tag throws, and the Catch
            ' below shows the error.
            Dim uniqueGuid = DirectCast(sender, Telerik.Windows.Controls.RadButton).Tag.ToString()

            Dim checkItem = DirectCast(radgrdStatusCheck.ItemsSource, List(Of Classes.StatusCheckItem)).Find(Function(f) f.UniqueGUID = uniqueGuid)
            If IsNothing(checkItem) Then Return

            Dim result = Common.VB.Dialogs.CdMsgBox.ShowMsg($"Auftrag: {checkItem.AuftragKey} ({checkItem.Schlagworte}) am: {checkItem.DatumNeu.ToString("dd.MM.yy")} löschen?", "Arbeitsauftrag löschen...", MessageBoxButton.YesNo, MessageBoxImage.Information, MessageBoxResult.None)
            If result <> MessageBoxResult.Yes Then Return

            ' The appointment must match both the assignment GUID and the exact DatumNeu
            ' timestamp; with no match, nothing is deleted.
            Dim arbauftermin = Classes.AppData.Termine.Find(Function(f) f.ArbeitsauftragGUID = checkItem.ArbeitsauftragGUID And f.DatumZeit = checkItem.DatumNeu)
            If IsNothing(arbauftermin) Then Return

            Dim status As String = String.Empty
            Dim repo = New Common.VB.Data.Repositories.ArbAufTerminRepository(Classes.AppSettings.DataAccess)
            repo.Delete(arbauftermin.RecordNr, status)

            ' Removing an item from a plain List does not refresh the grid, hence the Rebind.
            DirectCast(radgrdStatusCheck.ItemsSource, List(Of Classes.StatusCheckItem)).Remove(checkItem)
            radgrdStatusCheck.Rebind()
            ' Tells the opener that stored appointments have changed.
            Me.RecordsDeleted = True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Evt_radbtnArbeitHeute_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim uniqueGuid = DirectCast(sender, Telerik.Windows.Controls.RadButton).Tag.ToString()

            Dim checkItem = DirectCast(radgrdStatusCheck.ItemsSource, List(Of Classes.StatusCheckItem)).Find(Function(f) f.UniqueGUID = uniqueGuid)
            If IsNothing(checkItem) Then Return

            ' Dates are compared as dd.MM.yyyy strings, so the time is ignored: an entry at 14:30
            ' today counts as already planned for today.
            Dim auftragHeute = Classes.AppData.Termine.Find(Function(f) f.ArbeitsauftragGUID = checkItem.ArbeitsauftragGUID And f.DatumZeit.ToString("dd.MM.yyyy") = Date.Today.ToString("dd.MM.yyyy"))
            If Not IsNothing(auftragHeute) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg($"Arbeitsauftrag: {checkItem.AuftragKey} ({checkItem.Schlagworte}) wurde bereits am: {Date.Today.ToString("dd.MM.yy")} verplant.", "prüfe Mehrfachzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Return
            End If

            Dim result = Common.VB.Dialogs.CdMsgBox.ShowMsg($"Auftrag: {checkItem.AuftragKey} ({checkItem.Schlagworte}) zusätzlich heute am: {Date.Today.ToString("dd.MM.yy")} ausführen?", "Arbeitsauftrag löschen...", MessageBoxButton.YesNo, MessageBoxImage.Information, MessageBoxResult.None)
            If result <> MessageBoxResult.Yes Then Return

            Dim arbauftermin = Classes.AppData.Termine.Find(Function(f) f.ArbeitsauftragGUID = checkItem.ArbeitsauftragGUID And f.DatumZeit = checkItem.DatumNeu)
            If IsNothing(arbauftermin) Then Return

            ' The copy takes only the assignment GUID from the source appointment; its time is
            ' midnight today, and it gets a new GUID.
            Dim newRecord As New Common.VB.Data.Entities.ArbAufTermin()
            newRecord.ArbeitsauftragGUID = arbauftermin.ArbeitsauftragGUID
            newRecord.DatumZeit = Date.Today
            newRecord.ArbAufTerminGUID = Guid.NewGuid.ToString

            Dim status As String = String.Empty
            Dim repo = New Common.VB.Data.Repositories.ArbAufTerminRepository(Classes.AppSettings.DataAccess)
            repo.Insert(newRecord, status)
            ' The new record joins AppData.Termine only when the repository returns no status
            ' text, so the same-day check above finds it on a second click.
            If String.IsNullOrEmpty(status) Then Classes.AppData.Termine.Add(newRecord)

            Me.RecordsCopiedToday = True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
