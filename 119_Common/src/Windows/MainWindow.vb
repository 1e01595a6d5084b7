' Refreshes the main window's data panels (open items, projects, supplier bookings for invoice
' checking, Outlook appointments, print lists and the newsletter marker) without blocking the UI
' thread. The OP, project and supplier-booking loaders share one pattern: with pbolInit they first
' show a one-row placeholder list, and with pbolLaden they create a fresh DataSource, run its
' loader inside Task.Run, and pass the result to the matching UIAktualisieren method. A non-empty
' strErr after loading, or any exception, makes them return False, and dialogs appear only when
' pbolShowErrMsg is True. The appointment loader instead always reports errors and can show an
' info panel while it runs. The supplier-booking view keeps shared filter state in
' AppSettings.RechPruefDataContext.
Imports System.Data.EntityClient
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Windows.Controls
Imports System.Data.Entity.Core.Objects
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows.Threading
Imports Common.VB.Interfaces
Imports Common.VB.Controls
Imports System.Windows.Media
Imports Common.VB.Controls.DataViews
Imports Common.VB.Data
Imports Common.VB.Entitäten
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Entities.SQL
Imports Common.VB.Helper
Imports Common.VB.Helper.Tasks
Imports Common.VB.Extensions
Imports Classes
Imports ViewModels

Namespace Windows
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

#Region "Member, Cached-Properties etc"

#Region "Member"

#End Region

#End Region

#Region "Events"

#End Region

#Region "Subs, functions etc"

    Private Async Function NewsletterRefreshAsyncAfterDownload() As Task
        Try
            ' A negative DisplayNewsletter skips the newsletter update entirely.
            If AppSettings.Einstellungen.DisplayNewsletter >= 0 Then
                If Await NewsletterAktualisierenAsync(True, True, False) = True Then
                    ' The red background is set only when the update returns True; nothing in this
                    ' method resets it.
                    radmnuitmNewsInfo.Background = New SolidColorBrush(Colors.Red)
                End If
            End If
        Catch ex As Exception
            ' Exceptions are shown rather than rethrown, so awaiting this task never faults.
            CdMsgBox.ShowErr(ex)
        End Try
    End Function

    Private Async Function OPAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Dim datasrc As DataSource
        Try
            If pbolInit Then
                Dim lstOP As New Buchungen
                ' The wait text goes into RechnungsNummer so the grid has a visible row while the
                ' real data loads.
                lstOP.Liste.Add(New Buchung With {.RechnungsNummer = " bitte etwas Geduld, OP-Daten werden geladen... "})
                UIAktualisierenOP(lstOP)
            End If

            If pbolLaden Then
                datasrc = New DataSource
                Dim strErr As String = ""
                ' The loader runs on a pool thread. After the Await, execution resumes on the WPF
                ' dispatcher context, so UIAktualisierenOP can touch controls directly.
                Dim erg As Buchungen = (Await Task.Run(Function() datasrc.OPLaden(strErr)))
                ' The result is displayed before strErr is checked, so the placeholder is replaced
                ' even when the loader reports an error.
                UIAktualisierenOP(erg)
                If Not String.IsNullOrEmpty(strErr) Then
                    If pbolShowErrMsg = True Then
                        CdMsgBox.ShowMsg("Die Buchungen konnten nicht geladen werden.", "Fehlermeldung", "Die Buchungen konnten nicht geladen werden." & vbNewLine & vbNewLine & strErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    End If
                    ' With pbolShowErrMsg False, the failure is signalled only through this return
                    ' value.
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            If pbolShowErrMsg = True Then
                CdMsgBox.ShowErr(ex, "Die Buchungen konnten nicht geladen werden.")
            End If
            Return False
        End Try
    End Function

    Public Async Function OutlookTermineAktualisierenAsync(pdatStichtag As Date, pbolShowInfoPanel As Boolean) As Task(Of Boolean)
        Dim tag As Date = pdatStichtag

        If pbolShowInfoPanel = True Then
            ' The panel is cleared in the Finally block, so it disappears on success, on a
            ' reported error and on an exception alike.
            InfoPanel("Bitte etwas Geduld, aktualisiere Termine...", True)
        End If

        Try
            Dim datasrc As New DataSource
            Dim strErr As String = ""
            Dim erg As Termine = (Await Task.Run(Function() datasrc.OutlookTermineLaden(tag, strErr)))
            ' As with the other loaders, the returned appointments are shown even if strErr is set
            ' afterwards.
            UIAktualisierenOutlookTermine(erg)
            If Not String.IsNullOrEmpty(strErr) Then
                CdMsgBox.ShowMsg("Die Termine konnte nicht geladen werden.", "Fehlermeldung", "Die Termine konnte nicht geladen werden." & vbNewLine & vbNewLine & strErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Return False
            End If
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "Die Termine konnte nicht geladen werden.")
            Return False
        Finally
            If pbolShowInfoPanel = True Then
                InfoPanel(String.Empty, False)
            End If
        End Try
    End Function

    Private Async Function ProjekteAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Dim datasrc As DataSource
        Try
            If pbolInit Then
                Dim lstPrjs As New Projekte
                ' The wait text uses PrjSuchbegriff, the field the project list shows for the
                ' placeholder row.
                lstPrjs.Liste.Add(New Projekt With {.PrjSuchbegriff = " bitte etwas Geduld, Projekte werden geladen... "})
                UIAktualisierenProjekte(lstPrjs)
            End If

            If pbolLaden Then
                datasrc = New DataSource
                Dim strErr As String = ""
                Dim erg As Projekte = (Await Task.Run(Function() datasrc.ProjekteLaden(False, strErr)))
                UIAktualisierenProjekte(erg)
                If Not String.IsNullOrEmpty(strErr) Then
                    If pbolShowErrMsg = True Then
                        CdMsgBox.ShowMsg("Die Projekte konnten nicht geladen werden.", "Fehlermeldung", "Die Projekte konnten nicht geladen werden." & vbNewLine & vbNewLine & strErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    End If
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            If pbolShowErrMsg = True Then
                CdMsgBox.ShowErr(ex, "Die Projekte konnten nicht geladen werden.")
            End If
            Return False
        End Try
    End Function

    Private Async Function RechPruefAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Dim datasrc As DataSource
        Try
            Dim objAktUser As VelvelorPasswd
            Dim strErr As String = ""

            ' The shared context is created only on the first call. Later refreshes reuse it, so
            ' the filter and selection state chosen by the user survive reloads.
            If IsNothing(AppSettings.RechPruefDataContext) Then
                AppSettings.RechPruefDataContext = New LieferantenBuchungen
                With AppSettings.RechPruefDataContext
                    ' The filter flag is set through the property after construction, so its
                    ' property setter runs for this initial value.
                    .StatusFilterUngeprüftSelektiert = True 'http://stackoverflow.com/questions/20127300/inotifypropertychanged-null-on-this-property-changed
                    ' The selection list starts with one default VelvelorPasswd entry, followed by
                    ' every user in AppSettings.WDUsers.
                    .BearbeiterAuswahlListe = New List(Of VelvelorPasswd) From {New VelvelorPasswd()}
                    .BearbeiterAuswahlListe.AddRange(AppSettings.WDUsers)
                End With
            End If
            ' FirstOrDefault yields Nothing when UserNr matches no user. In that case, reading
            ' objAktUser.Name in the placeholder step throws, the Catch runs and the method
            ' returns False.
            objAktUser = AppSettings.WDUsers.FirstOrDefault(Function(u) u.Nummer = AppSettings.UserNr)

            If pbolInit Then
                Dim lstLBuch As New LieferantenBuchungen
                ' The placeholder row takes the context's current StatusFilter, so it carries the
                ' active status filter.
                Dim objLBuch As New LieferantenBuchung With {.LieferantName = " bitte etwas Geduld, Lieferantenbuchungen werden geladen... ", .StatusRechnung = AppSettings.RechPruefDataContext.StatusFilter}
                lstLBuch.Liste.Add(New LieferantenBuchungViewModel(objLBuch, objAktUser.Name, Environment.MachineName))
                UIAktualisierenRechPruef(lstLBuch)
            End If

            If pbolLaden Then
                datasrc = New DataSource
                ' The current user is passed to the loader, which may restrict the bookings it
                ' returns.
                Dim erg As LieferantenBuchungen = (Await Task.Run(Function() datasrc.LieferantenBuchungenLaden(objAktUser, strErr)))
                UIAktualisierenRechPruef(erg)
                If Not String.IsNullOrEmpty(strErr) Then
                    If pbolShowErrMsg = True Then
                        CdMsgBox.ShowMsg("Die Lieferantenbuchungen konnten nicht geladen werden.", "Fehlermeldung", "Die Lieferantenbuchungen konnten nicht geladen werden." & vbNewLine & vbNewLine & strErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    End If
                    ' A reported load error returns False even though the loaded list was already
                    ' shown.
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            If pbolShowErrMsg = True Then
                CdMsgBox.ShowErr(ex, "Die Lieferantenbuchungen konnten nicht geladen werden.")
            End If
            Return False
        End Try
    End Function

    Private Async Function SonstigeDatenAktualisierenAsync() As Task
        Try
            ' Both flags are passed as True. Any exception ends here in an error dialog, not in
            ' the caller.
            Await DruckListenAktualisierenAsync(True, True)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Function

#End Region

#Region "Worker"


#End Region

End Class
End Namespace
