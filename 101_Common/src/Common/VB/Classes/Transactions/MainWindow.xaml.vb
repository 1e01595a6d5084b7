' Loads the current user's global DMS settings into the window's view model, saves only the
' properties recorded as changed, and can delete every stored document-view setting for all users
' inside one transaction scope. ITransactionScope pairs disposal with a Complete call, so a Using
' block can mark its work as finished before the scope is disposed. The Loaded handler must
' succeed, or the application shuts down. Closing with pending changes asks whether to save, and
' the window stays open on Cancel or on a failed save.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Classes.Transactions
    ''' <summary>
    ''' Callers open the scope in a Using block and call Complete only after all of the work has
    ''' succeeded, so leaving the block early disposes the scope without it.
    ''' </summary>
    Public Interface ITransactionScope
        Inherits IDisposable

        Sub Complete()
    End Interface
End Namespace

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow : Inherits System.Windows.Window

#Region "Vorhandene Einstellungen auslesen/speichern"

    ''' <summary>
    ''' Creates the view model lazily when DataContext is empty, so handlers can use VM before
    ''' anything assigns one; if DataContext holds another type, DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            If IsNothing(DataContext) Then
                DataContext = New ViewModels.MainWindowViewModel()
            End If
            Return DirectCast(Me.DataContext, ViewModels.MainWindowViewModel)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Button handlers catch every exception and show it, so a failure never escapes the WPF event.
    ''' </summary>
    Private Sub Evt_btnDokuAnsichtReset_Click(sender As Object, e As RoutedEventArgs) Handles btnDokuAnsichtReset.Click
        Try
            Call DokumentenAnsichtZuruecksetzen()

        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    Private Sub Evt_btnSpeichern_Click(sender As Object, e As RoutedEventArgs) Handles btnSpeichern.Click
        Try
            Call EinstellungenSpeichern()

        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' EinstellungenLaden has already shown its error message, so the handler only shuts
            ' down and exits before the visibility flag is set.
            If Not EinstellungenLaden() Then
                My.Application.Shutdown()
                Exit Sub
            End If

            ' The second = is a comparison, so the flag is True just when BenutzerNr equals 999.
            ' For example, BenutzerNr 5 yields False.
            VM.AlleEinstellungenSichtbar = Classes.AppSettings.Instance.BenutzerNr = 999

        Catch ex As Exception
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            ' Unlike the button handlers, an exception while loading ends the application.
            My.Application.Shutdown()

        End Try
    End Sub

    Private Function DokumentenAnsichtZuruecksetzen() As Boolean
        Dim result As MessageBoxResult = MessageBox.Show("Möchten Sie jetzt wirklich die Dokumenten-Ansicht für alle Benutzer auf die Default-Ansicht zurücksetzen?", "Frage", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If result <> MessageBoxResult.Yes Then
            Return False
        End If

        ' This repository gets Nothing as its data access and is used only for DBName, which
        ' becomes the tenant id of the settings repository.
        Dim repoWADMSGlobEinst As New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(Nothing)
        Dim mandantID As String = repoWADMSGlobEinst.DBName
        Dim repoEinst As New Common.VB.Data.Repositories.EinstellungRepository(Classes.AppSettings.Instance.DataAccess, mandantID)
        Dim error1 As String = ""
        ' Errors come back through error1 rather than as exceptions, and any non-empty text counts
        ' as a failure.
        Dim lstEinstellungen = repoEinst.GetListByEinstellung("DokumentenAnsichten", error1)

        If Not String.IsNullOrEmpty(error1) Then
            MessageBox.Show("Fehler beim Einlesen der Benutzer-Einstellungen zur Dokumenten-Ansicht" & vbNewLine & vbNewLine & error1, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        ' All deletions share one scope; a failed delete returns from inside the Using, so the
        ' scope is disposed without Complete having been called.
        Using scope = Common.VB.Classes.Transactions.TransactionScopeFactory.CreateScope()

            For Each einst In lstEinstellungen
                repoEinst.Delete(einst.RecordNr, error1)
                If Not String.IsNullOrEmpty(error1) Then
                    MessageBox.Show("Fehler beim Löschen der Benutzer-Einstellungen zur Dokumenten-Ansicht" & vbNewLine & vbNewLine & error1, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
            Next

            ' Reached only after every record has been deleted without an error. An empty list
            ' completes immediately.
            scope.Complete()
        End Using

        MessageBox.Show("Dokumenten-Ansicht für alle Benutzer zurücksetzt.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
        Return True
    End Function

    ''' <summary>
    ''' Returns False only when the repository reports an error. A missing record becomes a new
    ''' default entity, so a user without stored settings can still open the window.
    ''' </summary>
    Private Function EinstellungenLaden() As Boolean
        Dim repoWADMSGlobEinst As New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(Classes.AppSettings.Instance.DataAccess)
        Dim error1 As String = ""
        Dim einst = repoWADMSGlobEinst.Get(Classes.AppSettings.Instance.BenutzerNr, error1)

        If Not String.IsNullOrEmpty(error1) Then
            MessageBox.Show(error1, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        If einst Is Nothing Then
            einst = New Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen()
        End If
        VM.Einstellungen = einst

        Return True
    End Function

    Private Function EinstellungenSpeichern() As Boolean
        ' GeaenderteEinstellungen holds property names, which are copied into the repository's
        ' PropertiesFilter before Update. With an empty list nothing is written, but the success
        ' message still appears.
        If VM.GeaenderteEinstellungen.Count > 0 Then
            Dim repoWADMSGlobEinst As New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(Classes.AppSettings.Instance.DataAccess)
            Call VM.GeaenderteEinstellungen.ForEach(Sub(strProp As String)
                                                        repoWADMSGlobEinst.PropertiesFilter.Add(strProp)
                                                    End Sub)
            Dim error1 As String = ""
            Call repoWADMSGlobEinst.Update(VM.Einstellungen, Classes.AppSettings.Instance.BenutzerNr, error1)
            If Not String.IsNullOrEmpty(error1) Then
                MessageBox.Show(error1, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

            ' The list is cleared only after a successful update, so after a failure the names
            ' remain and Closing still asks about saving.
            Call VM.GeaenderteEinstellungen.Clear()
        End If
        MessageBox.Show("Einstellungen gespeichert.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
        Return True
    End Function

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Declared outside Try so the Catch block can tell whether the user had asked to save.
        Dim result As MessageBoxResult = MessageBoxResult.None
        Try
            ' Answering No closes the window without saving. Cancel, or Yes followed by a failed
            ' save, sets e.Cancel and keeps the window open.
            If VM.GeaenderteEinstellungen.Count > 0 Then
                result = MessageBox.Show("Wollen Sie die Änderungen an den Einstellungen speichern?", "Frage", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                If result = MessageBoxResult.Cancel Then
                    e.Cancel = True
                ElseIf result = MessageBoxResult.Yes Then
                    If Not EinstellungenSpeichern() Then
                        e.Cancel = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception during a requested save cancels the close so the unsaved values are
            ' not lost.
            If result = MessageBoxResult.Yes Then
                e.Cancel = True
            End If
            MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

End Class
