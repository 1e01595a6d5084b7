' Shows bookings in a grid where the user can regroup them by project or customer, edit notes, and
' double-click to open an external program for the selected booking's customer. Edited notes are
' saved through DataSource only when the text actually changed. The grid's view state is
' registered with a ViewStateManager that is created on first access, using a key derived from
' StorageKey. Launching the external program needs op.exe in the configured client folder and a
' selected row.
Imports System
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Calvario.Configuration.Contract.ClassesPublic
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Classes.UI
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Constants
Imports Common.VB.Dialogs
Imports Common.VB.Extensions
Imports Common.VB.Interfaces
Imports Classes

Namespace UserControls
Partial Public Class ucOP
    Implements IViewStateManagerClient

    Private _VSM As ViewStateManager

    Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
        Get

            ' Created on first access only, so the grid's view state is registered exactly once
            ' and later calls return the same manager.
            If IsNothing(_VSM) Then
                _VSM = New ViewStateManager
                _VSM.ViewStates.Add(New RadGridViewViewState(Me.StorageKey, Me.radgrdOP.Name, AppSettings.ComputerUserSettings))
            End If
            Return _VSM

        End Get
    End Property

    Public ReadOnly Property StorageKey As String
        Get
            ' Uses the runtime type name, so this control gets "InfoCenter_ucOP" and a derived
            ' class would get its own key.
            Return "InfoCenter_" & Me.GetType().Name
        End Get
    End Property


#Region "Events"

    Private Sub Event_radcboGruppierung_Checked(sender As Object, e As RoutedEventArgs) Handles radradGruppierungKeine.Checked, radradGruppierungProjekte.Checked, radradGruppierungKunde.Checked

        Try

            If Not IsNothing(radgrdOP) Then
                ' Clearing first makes each option replace the previous grouping rather than stack
                ' on it; tag "1", or any unmatched tag, leaves the grid ungrouped.
                radgrdOP.GroupDescriptors.Clear()

                ' A radio button whose Tag is Nothing makes ToString throw, and the Catch below
                ' reports it.
                Select Case DirectCast(sender, Telerik.Windows.Controls.RadRadioButton).Tag.ToString

                    Case "1"

                    Case "2"
                        radgrdOP.GroupDescriptors.Add(New Telerik.Windows.Data.GroupDescriptor With {
                            .Member = "Projekt.PrjNr",
                            .DisplayContent = "Projekt",
                            .SortDirection = ComponentModel.ListSortDirection.Ascending})
                        ' Expanding after grouping keeps every row visible instead of showing only
                        ' collapsed group headers.
                        radgrdOP.ExpandAllGroups()
                    Case "3"
                        radgrdOP.GroupDescriptors.Add(New Telerik.Windows.Data.GroupDescriptor With {
                            .Member = "Projekt.PrjKunde.KundeName1",
                            .DisplayContent = "Kunde",
                            .SortDirection = System.ComponentModel.ListSortDirection.Ascending})
                        radgrdOP.ExpandAllGroups()
                End Select

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radgrdPrjRep_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdOP.MouseDoubleClick

        Try
            OPAufrufen()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radgrdOP_RowEditEnded(sender As Object, e As Telerik.Windows.Controls.GridViewRowEditEndedEventArgs)

        Const SPALTE_NOTIZEN As String = "Notizen"
        Dim strAlteNotiz As String = String.Empty

        Try

            Dim oldNotiz As IDictionary(Of String, Object) = e.OldValues
            ' If the old values hold no "Notizen" entry, strAlteNotiz stays empty, so any
            ' non-empty new note counts as a change; an old value of Nothing makes ToString throw
            ' into the error box.
            For Each kvpProp As KeyValuePair(Of String, Object) In oldNotiz
                If kvpProp.Key = SPALTE_NOTIZEN Then
                    strAlteNotiz = kvpProp.Value.ToString
                End If
            Next

            ' VB string equality treats Nothing and "" as equal, so changing an unset note to an
            ' empty one does not trigger a save.
            If Not CType(e.NewData, Buchung).Notizen = strAlteNotiz Then
                Dim ds = New DataSource
                Dim strMessage As String = ""
                ds.NotizenAktualisieren(CType(e.NewData, Buchung), strMessage)
                ' DataSource signals failure only through strMessage, so a non-empty message after
                ' the call is the sole error indicator here.
                If Not String.IsNullOrEmpty(strMessage) Then
                    Dim strMsgInfo = "Die Notiz konnte nicht gesichert werden."
                    Dim strMsgOutput As String = strMsgInfo & vbNewLine & vbNewLine & strMessage
                    ' The short text is the main message, and the full text with the underlying
                    ' message is offered as the details part.
                    CdMsgBox.ShowMsg(strMsgInfo, "Fehlermeldung", strMsgOutput, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_hypNotizen_Click(sender As Object, e As RoutedEventArgs)

        Try

            If TypeOf sender Is Documents.Hyperlink Then
                Dim strNotizen As String = CType(CType(Me.radgrdOP.ItemsSource, Telerik.Windows.Data.QueryableCollectionView).CurrentItem, Buchung).Notizen
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

    Public Sub New()
        Me.InitializeComponent()
        ' Setting the language makes bound dates and numbers in the grid format with German
        ' conventions.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")

    End Sub

    Private Sub OPAufrufen()

        Try

            ' The folder path is concatenated directly, so VelvelorPfadClient must end with a path
            ' separator.
            If Not System.IO.File.Exists(AppSettings.VelvelorPfadClient & "op.exe") Then
                System.Windows.Forms.MessageBox.Show("OP liegt im VelveLor-Verzeichnis nicht vor.", "OP kann nicht aufgerufen werden...", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            ' A double-click on an empty area of the grid or on a header can arrive with no
            ' selection, so this check stops before the cast below.
            If IsNothing(radgrdOP.SelectedItem) Then
                System.Windows.Forms.MessageBox.Show("Bitte wählen Sie zuerst eine Rechnung aus der Liste aus.", "OP aufrufen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim Buchung As Buchung = CType(radgrdOP.SelectedItem, Buchung)
            ' The customer number gets a "K" prefix, so KundeNr 1234 is passed as "K1234",
            ' together with the current user and company numbers.
            ProgramCaller.CallOP("K" & Buchung.Projekt.PrjKunde.KundeNr, AppSettings.UserNr, AppSettings.DataAccess.FirmenNr)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
End Namespace
