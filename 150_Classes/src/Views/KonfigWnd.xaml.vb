' Shows a configuration window whose general tab is bound to the passed AllgKonfigViewModel and
' whose Rubrik grid lists RubrikViewModel items from AppData.Rubriken. RefreshRubriken reloads
' that list, hooks each item's PropertyChanged so every edit is written back through
' ArbAufRubrikRepository.Update, and puts the selected row into the property grid
' radproRubrikAllgemein. Adding and deleting go through Telerik prompt and confirm dialogs whose
' Closed callbacks call the repository and then RefreshRubriken. Closing can be cancelled once
' when the ArbAufAlleFristMonate hint has just become visible, and most handlers report exceptions
' through CdMsgBox.ShowErr instead of letting them escape.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports System.ComponentModel
Imports Common.VB.Dialogs
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports ViewModels
Imports Classes
Imports Common.VB.Data

Namespace Views
Public Class KonfigWnd

    Private ReadOnly Property AllgKonfigVM As AllgKonfigViewModel
    ''' <summary>
    ''' Holds whether the hint was visible when the window opened; the Closing handler sets it to
    ''' True after cancelling once, so the next close goes through.
    ''' </summary>
    Private _ArbAufAlleFristMonateHinweisAlreadyVisible As Boolean

    Public Sub New(ByVal pAllgKonfigVM As AllgKonfigViewModel)

        ' The check runs before InitializeComponent, so a Nothing argument throws before any
        ' controls are built.
        If pAllgKonfigVM Is Nothing Then Throw New ArgumentNullException(NameOf(pAllgKonfigVM))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _AllgKonfigVM = pAllgKonfigVM
        ' Only the general tab gets this DataContext; the Rubrik grid gets its own list in
        ' RefreshRubriken.
        Me.radtabitAllgemein.DataContext = AllgKonfigVM
        _ArbAufAlleFristMonateHinweisAlreadyVisible = AllgKonfigVM.ArbAufAlleFristMonateHinweisVisible

    End Sub

    Private Sub Evt_radbtnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Example: the hint is hidden at open and becomes visible during editing, so the first close
    ''' is cancelled and the window stays open with the hint showing. The second close finds the
    ''' flag True and unhooks the Rubrik handlers.
    ''' </summary>
    Private Sub Evt_KonfigWnd_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If AllgKonfigVM.ArbAufAlleFristMonateHinweisVisible And Not _ArbAufAlleFristMonateHinweisAlreadyVisible Then
                _ArbAufAlleFristMonateHinweisAlreadyVisible = True
                e.Cancel = True
            Else
                ' Detaching stops later changes to these view models from calling
                ' Evt_Rubrik_PropertyChanged and writing to the repository through a closed
                ' window.
                For Each lobjRubrikVM As RubrikViewModel In CType(Me.radgrdRubrik.DataContext, List(Of RubrikViewModel))
                    RemoveHandler lobjRubrikVM.PropertyChanged, AddressOf Evt_Rubrik_PropertyChanged
                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The Rubrik list is loaded after the first render, not in the constructor, and any error
    ''' appears over the visible window.
    ''' </summary>
    Private Sub Evt_KonfigWnd_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            RefreshRubriken()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' pintRecordNr 0 selects the first row; a positive value selects the row with that RecordNr,
    ''' or none if it is not found.
    ''' </summary>
    Private Sub RefreshRubriken(Optional ByVal pintRecordNr As Integer = 0)
        Try
            ' Detached while rebinding so that selection changes during the rebuild do not reach
            ' the property grid; it is attached again at the end.
            RemoveHandler Me.radgrdRubrik.SelectionChanged, AddressOf Evt_radgrdRubrik_SelectionChanged

            ' The list is set to Nothing here and again after each Update, before it is read again
            ' on the next line.
            AppData.Rubriken = Nothing
            ' The grid shows the Rubriken sorted by Bezeichnung.
            Dim llstRubrik As List(Of RubrikViewModel) = (From lobjRubrik As RubrikViewModel In AppData.Rubriken Order By lobjRubrik.Bezeichnung).ToList
            For Each lobjRubrikVM As RubrikViewModel In llstRubrik
                ' Removing before adding leaves exactly one handler on an item that was already
                ' hooked by an earlier refresh, so one edit leads to one Update call.
                RemoveHandler lobjRubrikVM.PropertyChanged, AddressOf Evt_Rubrik_PropertyChanged
                AddHandler lobjRubrikVM.PropertyChanged, AddressOf Evt_Rubrik_PropertyChanged
            Next
            Me.radgrdRubrik.DataContext = llstRubrik
            If pintRecordNr > 0 Then
                Me.radgrdRubrik.SelectedItem = llstRubrik.Find(Function(lobjRubrik As RubrikViewModel) lobjRubrik.RecordNr = pintRecordNr)
            ElseIf CType(Me.radgrdRubrik.ItemsSource, List(Of RubrikViewModel)).Count > 0 Then
                Me.radgrdRubrik.SelectedItem = llstRubrik(0)
            End If
            ' The selection was set while the SelectionChanged handler was detached, so the
            ' property grid is filled here directly.
            Dim lobjRubrikHasSelected As RubrikViewModel = CType(Me.radgrdRubrik.SelectedItem, RubrikViewModel)
            If Not IsNothing(lobjRubrikHasSelected) Then Me.radproRubrikAllgemein.Item = lobjRubrikHasSelected

            AddHandler Me.radgrdRubrik.SelectionChanged, AddressOf Evt_radgrdRubrik_SelectionChanged
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the Rubrik menu link only while the tab named radtabitmRubrik is selected; the
    ''' Nothing check covers calls made before hypRubrikMenue exists.
    ''' </summary>
    Private Sub Evt_radtabKonfig_SelectionChanged(sender As Object, e As RadSelectionChangedEventArgs)
        Try
            If Not IsNothing(Me.hypRubrikMenue) Then
                If CType(CType(sender, RadTabControl).SelectedItem, RadTabItem).Name = "radtabitmRubrik" Then
                    Me.hypRubrikMenue.IsEnabled = True
                Else
                    Me.hypRubrikMenue.IsEnabled = False
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_hypRubrikMenue_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the Rubrik context menu with its add and delete items.
        Me.radconmnuRubrik.IsOpen = True
    End Sub

    ''' <summary>
    ''' Only the first newly selected item is shown; a pure deselection leaves the previous item in
    ''' the property grid.
    ''' </summary>
    Private Sub Evt_radgrdRubrik_SelectionChanged(sender As Object, e As SelectionChangeEventArgs)
        Try
            If Not IsNothing(e.AddedItems) Then
                If e.AddedItems.Count > 0 Then
                    Dim lobjRubrikVM As RubrikViewModel = CType(e.AddedItems(0), RubrikViewModel)
                    If Not IsNothing(lobjRubrikVM) Then
                        Me.radproRubrikAllgemein.Item = lobjRubrikVM
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radmnuitmRubrikAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Dim ldiagParam As New Telerik.Windows.Controls.DialogParameters With {.Header = "neue Rubrik...",
                                                                                .Content = " Name der neuen Rubrik: ",
                                                                                .OkButtonContent = "OK",
                                                                                .Closed = AddressOf Evt_OnPromptClosedRubrikAdd,
                                                                                .Owner = Application.Current.MainWindow}
            ' The prompt does not block; its result arrives in Evt_OnPromptClosedRubrikAdd.
            RadWindow.Prompt(ldiagParam)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_OnPromptClosedRubrikAdd(ByVal sender As Object, ByVal e As WindowClosedEventArgs)
        Try
            ' A cancelled prompt or a blank name does nothing.
            If Not e.PromptResult Is Nothing AndAlso e.PromptResult.Trim <> String.Empty Then
                Dim lstrRubrikName As String = e.PromptResult.Trim
                ' The duplicate check ignores case, so "Alpha" is rejected when "ALPHA" exists.
                Dim lobjRubrikSelected As RubrikViewModel = AppData.Rubriken.Find(Function(lobjRubrik As RubrikViewModel) lobjRubrik.Bezeichnung.ToUpper = lstrRubrikName.ToUpper)
                If IsNothing(lobjRubrikSelected) Then
                    Dim lobjKonfigRepo As New ArbAufRubrikRepository(AppSettings.DataAccess)
                    Dim lstrErrMessage As String = String.Empty
                    ' The GUID is created here so that the new row can be read back by it to learn
                    ' its RecordNr.
                    Dim lstrRubrikGUID As String = Guid.NewGuid.ToString
                    lobjKonfigRepo.Insert(New ArbAufRubrik With {.Bezeichnung = e.PromptResult.Trim, .ArbAufRubrikGUID = lstrRubrikGUID, .Farbe = "#FF0070C0"}, lstrErrMessage)
                    If Not String.IsNullOrEmpty(lstrErrMessage) Then Throw New Exception(lstrErrMessage)
                    Dim lobjNewRubrik As ArbAufRubrik = lobjKonfigRepo.GetByArbAufRubrikGUID(lstrRubrikGUID, lstrErrMessage)
                    ' Reloads the grid and selects the row that was just inserted.
                    RefreshRubriken(lobjNewRubrik.RecordNr)
                Else
                    RadWindow.Alert(New DialogParameters With {.Content = New TextBlock With {.Text = "Rubrik: " & lobjRubrikSelected.Bezeichnung & " exitsiert bereits.", .TextWrapping = TextWrapping.Wrap, .Width = 300},
                                                               .Header = "prüfe Rubrik..."})

                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Evt_radmnuitmRubrikDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Dim lobjRubrikVM As RubrikViewModel = CType(Me.radgrdRubrik.SelectedItem, RubrikViewModel)
            ' With no row selected, no confirmation is shown.
            If Not IsNothing(lobjRubrikVM) Then
                Dim ldiagParam As New Telerik.Windows.Controls.DialogParameters With {.Header = "Rubrik löschen...",
                                                                                .Content = " Rubrik: " & lobjRubrikVM.Bezeichnung & " löschen?",
                                                                                .Closed = AddressOf Evt_OnConfirmClosedRubrikDelete,
                                                                                .Owner = Application.Current.MainWindow}
                RadWindow.Confirm(ldiagParam)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_OnConfirmClosedRubrikDelete(ByVal sender As Object, ByVal e As WindowClosedEventArgs)
        Try
            ' Only a confirmed dialog deletes; the row is read again from the grid's current
            ' selection.
            If e.DialogResult Then
                Dim lobjRubrikVM As RubrikViewModel = CType(Me.radgrdRubrik.SelectedItem, RubrikViewModel)
                Dim lobjKonfigRepo As New ArbAufRubrikRepository(AppSettings.DataAccess)
                Dim lstrErrMessage As String = String.Empty
                lobjKonfigRepo.Delete(lobjRubrikVM.RecordNr, lstrErrMessage)
                If Not String.IsNullOrEmpty(lstrErrMessage) Then Throw New Exception(lstrErrMessage)
                ' No record number is passed, so the first remaining row is selected.
                RefreshRubriken()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Any property change, whichever property it is, writes the item's whole Model back and then
    ''' resets AppData.Rubriken.
    ''' </summary>
    Private Sub Evt_Rubrik_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim lobjRubrikVM As RubrikViewModel = CType(sender, RubrikViewModel)

            Dim lobjKonfigRepo As New ArbAufRubrikRepository(AppSettings.DataAccess)
            Dim lobjRubrik As ArbAufRubrik = lobjRubrikVM.Model
            Dim lstrErrMessage As String = String.Empty
            lobjKonfigRepo.Update(lobjRubrik, lstrErrMessage)
            If Not String.IsNullOrEmpty(lstrErrMessage) Then Throw New Exception(lstrErrMessage)
            AppData.Rubriken = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
End Namespace
