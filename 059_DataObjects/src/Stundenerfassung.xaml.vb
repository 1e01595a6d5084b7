' Drives an hour-entry grid: the filter controls choose a date range, a project and an employee,
' GetDataStundenErfassung loads the matching wage rows from PlanData.ProjektData, and
' SetDataStundenErfassung writes the edited rows back together with a queue of deleted record
' numbers. Each row points to its project, employee and project type by position in the three
' column lists InitControls builds, and CompleteValues turns those positions back into numbers
' before every save. Rows are identified by GUID strings, some carried in control Tags, and
' SelectedItem is kept on the current cell's row so handlers can act on it. InitControls and
' SetFilter must run before the first load. CheckChanges runs before a reload or filter change and
' offers to save rows flagged Changed and any pending deletions.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports Common.VB.UserControls
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports Telerik.Windows
Imports Telerik.Windows.Controls

Public Class Stundenerfassung

#Region "Members"

    Private _BookMarkLohnarten As List(Of DataObjectLohnart)
    ''' <summary>
    ''' Filter values passed to GetDataStundenErfassung. SetFilter sets them to the raw project
    ''' number and the employee Nummer of the selected filter items, or to Nothing when no filter is
    ''' chosen. The load turns Nothing into an empty string for the back end call.
    ''' </summary>
    Private _FilterNummer As String
    Private _FilterPrjNr As String
    ''' <summary>
    ''' Evt_radmskZeitKommtGeht_GotFocus records here the text each of the come, go and HH:MM masked
    ''' inputs held at the moment it gained focus.
    ''' </summary>
    Private _GehtMerker As String
    Private _KommtMerker As String
    ''' <summary>
    ''' List returned by the last GetDataStundenErfassung. Right after loading it is the same list
    ''' object the grid uses as its ItemsSource.
    ''' </summary>
    Private _Lohnwerte As List(Of DataObjectLohnwertErfassung)
    ''' <summary>
    ''' RecordNr of each row removed through DeleteItem since the last load; it is handed to
    ''' SetDataLohnwerteKomfort on save. GetDataStundenErfassung creates it fresh and
    ''' ResetChangedFlags empties it, so it is Nothing until the first load.
    ''' </summary>
    Private _LohnwerteDeleted As List(Of Long)
    ''' <summary>
    ''' Source of the project column, built by InitControls. A row's ListIndexProjekt is a position
    ''' in this list. Notizen holds the raw project number and PrjNr holds the two-line display
    ''' text.
    ''' </summary>
    Private _PrjList As List(Of DataObjectProjekt)
    Private _ProjektList As List(Of String)
    Private _StdDezMerker As Double
    Private _StdHHMMMerker As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gives outside code access to the same field that SetFilter, InitControls and the filter
    ''' reset link write. Setting it does not reload the grid; only the next GetDataStundenErfassung
    ''' reads it.
    ''' </summary>
    Public Property FilterNummer As String
        Get
            Return _FilterNummer
        End Get
        Set(value As String)
            _FilterNummer = value
        End Set
    End Property

    Public Property FilterPrjNr As String
        Get
            Return _FilterPrjNr
        End Get
        Set(value As String)
            _FilterPrjNr = value
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Puts the current cell on the fourth item in the grid's display order, in the HH:MM column,
    ''' gives the grid focus and opens the editor there.
    ''' </summary>
    Private Sub Evt_Button_Click(sender As Object, e As RoutedEventArgs)
        With radgrdLohnwerte
            .CurrentCellInfo = New GridViewCellInfo(.Items(3), .Columns("radgrdcolStundenHHMM"))
            .Focus()
            .BeginEdit()
        End With
    End Sub

    Private Sub Evt_ComboBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
    End Sub

    ''' <summary>
    ''' A change in any date, project or employee filter invalidates the rows on screen. Pending
    ''' edits are offered for saving first. The grid is then emptied, so no row loaded under the old
    ''' filter stays visible until the Load button runs again. The check for Nothing skips all of
    ''' this before the first load, when there are no rows yet and no deletion queue.
    ''' </summary>
    Private Sub Evt_Filter_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles raddtpZeitraumVon.SelectionChanged, raddtpZeitraumBis.SelectionChanged, radacbFilterProjekt.SelectionChanged, radacbFilterMitarbeiter.SelectionChanged
        Try
            If Not IsNothing(radgrdLohnwerte.ItemsSource) Then
                CheckChanges()
                With radgrdLohnwerte
                    .ItemsSource = New List(Of DataObjectLohnwertErfassung)
                    .Rebind()
                End With
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears both filter fields and all four filter controls, and shows the project, date and
    ''' employee columns again. The next load runs SetFilter, which works out column visibility
    ''' again from the controls.
    ''' </summary>
    Private Sub Evt_hypFilterDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            _FilterNummer = Nothing
            _FilterPrjNr = Nothing
            radacbFilterProjekt.SelectedItem = Nothing
            raddtpZeitraumVon.SelectedValue = Nothing
            raddtpZeitraumBis.SelectedValue = Nothing
            radacbFilterMitarbeiter.SelectedItem = Nothing
            radgrdcolProjekt.IsVisible = True
            radgrdcolDatum.IsVisible = True
            radgrdcolMitarbeiter.IsVisible = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The hyperlink's Tag carries the GUID of the row it sits in, so the delete acts on the
    ''' clicked row rather than on the selected one.
    ''' </summary>
    Private Sub Evt_hypLöschen_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is Hyperlink Then
                Dim strGUIDDelete As String = CStr(CType(sender, Hyperlink).Tag)
                DeleteItem(strGUIDDelete)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every wage type of the selected row to zero hours, then rebinds so the grid shows the
    ''' new values. Without a selected row nothing happens.
    ''' </summary>
    Private Sub Evt_hypZurücksetzen_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdLohnwerte.SelectedItem) Then
                For Each objLohnart As DataObjectLohnart In CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenLohnartVerbucht
                    objLohnart.Stunden = 0
                Next
                radgrdLohnwerte.Rebind()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_lblLohnartInfo_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            StartStundenerfassung()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles LostFocus of all four filter controls but acts only when the from-date loses focus.
    ''' If the to-date is empty or earlier, it is set to the from-date. Comparing with an empty
    ''' picker yields Nothing, which If treats as False, so the IsNothing test is what catches an
    ''' empty to-date.
    ''' </summary>
    Private Sub Evt_radacbFilterProjekt_LostFocus(sender As Object, e As RoutedEventArgs) Handles raddtpZeitraumVon.LostFocus, raddtpZeitraumBis.LostFocus, radacbFilterProjekt.LostFocus, radacbFilterMitarbeiter.LostFocus
        Try
            If sender Is raddtpZeitraumVon Then
                If raddtpZeitraumBis.SelectedDate < raddtpZeitraumVon.SelectedDate Or IsNothing(raddtpZeitraumBis.SelectedDate) Then
                    raddtpZeitraumBis.SelectedDate = raddtpZeitraumVon.SelectedDate
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' F5 in a filter box opens the search list in filter mode, which returns the picked item. A
    ''' cancelled search returns Nothing, so the filter is cleared.
    ''' </summary>
    Private Sub Evt_radacbFilter_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radacbFilterProjekt.PreviewKeyDown, radacbFilterMitarbeiter.PreviewKeyDown
        Try
            If e.Key = Key.F5 Then
                If sender Is radacbFilterProjekt Then
                    Dim objProjekt As DataObjectProjekt = ProjektByF5(True)
                    radacbFilterProjekt.SelectedItem = objProjekt
                ElseIf sender Is radacbFilterMitarbeiter Then
                    Dim objMitarbeiter As DataObjectMitarbeiter = MitarbeiterByF5(True)
                    radacbFilterMitarbeiter.SelectedItem = objMitarbeiter
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' CheckChanges must come first because SetFilter and GetDataStundenErfassung replace the
    ''' filters and the rows. Edits the user declines to save at that point are dropped by the
    ''' reload.
    ''' </summary>
    Private Sub Evt_radbtnLoad_Click(sender As Object, e As RoutedEventArgs) Handles radbtnLoad.Click
        Try
            CheckChanges()
            SetFilter()
            GetDataStundenErfassung()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both the OK and the Cancel button. Both clear Settings.RegisterChanges, call
    ''' LockLohnwerte(True) on the main window and select its planning detail tab. Only OK drops
    ''' incomplete rows, resolves the list positions and saves. Cancel leaves the rows and their
    ''' Changed flags as they are.
    ''' </summary>
    Private Sub Evt_radbtnLohnwerteOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            Settings.RegisterChanges = False
            If sender Is radbtnLohnwerteOK Then
                ' The order matters. RemoveEmptyItems first drops rows that lack an employee or
                ' project. CompleteValues then writes PrjNr, MA_Nummer, MitarbeiterRecNr and
                ' Reparatur from the positions, and only then does the save send those values.
                RemoveEmptyItems()
                CompleteValues()
                SetDataStundenErfassung()
            End If
            With CType(My.Application.MainWindow, Main)
                .LockLohnwerte(True)
                .radtabitmPlanungDetail.IsSelected = True
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a row's employee number and its employee position consistent after either of the two
    ''' employee columns has been edited in the grid.
    ''' </summary>
    Private Sub Evt_radgrdLohnwerte_CellEditEnded(sender As Object, e As GridViewCellEditEndedEventArgs) Handles radgrdLohnwerte.CellEditEnded
        Try
            If CType(e.Source, RadGridView).CurrentColumn.Name = "radgrdcolNummer" Then
                If Not IsNothing(radgrdLohnwerte.SelectedItem) Then
                    Dim strNummer As String = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MA_Nummer
                    Dim intNummer As Integer = 0
                    ' The typed number is compared as an integer with each employee's Nummer, so
                    ' typing 12 finds an employee stored as 0012 and sets ListIndexMitarbeiter to
                    ' that employee's position in the column list. Text that is not an integer is
                    ' left as typed and the position is not touched.
                    If Integer.TryParse(strNummer, intNummer) Then
                        Dim intIndex As Integer = 0
                        Dim bolFound As Boolean = False
                        For Each objMitarbeiter As DataObjectMitarbeiter In radgrdcolMitarbeiter.ItemsSource
                            Dim intMitarbeiterNummer As Integer = 0
                            ' Employees whose Nummer is not an integer can never match here. On a
                            ' match MA_Nummer keeps the typed form; CompleteValues overwrites it
                            ' with the list's Nummer before saving.
                            If Integer.TryParse(objMitarbeiter.Nummer, intMitarbeiterNummer) AndAlso intNummer = intMitarbeiterNummer Then
                                If CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter <> intIndex Then
                                    CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter = intIndex
                                End If
                                bolFound = True
                                Exit For
                            End If
                            intIndex += 1
                        Next
                        ' An integer that matches no employee clears the number and sets the
                        ' position to -1, so RemoveEmptyItems drops the row on save unless an
                        ' employee is chosen.
                        If Not bolFound Then
                            CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter = -1
                            CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MA_Nummer = String.Empty
                        End If
                    End If
                End If
            ElseIf CType(e.Source, RadGridView).CurrentColumn.Name = "radgrdcolMitarbeiter" Then
                ' Takes the employee at the row's ListIndexMitarbeiter and copies its Nummer and
                ' RecordNr into the row, writing each only when it differs. A position of -1 means
                ' no employee and leaves the row as it is.
                Dim intListIndex As Integer = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter
                If intListIndex >= 0 Then
                    Dim strMitarbeiterNummer As String = CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))(intListIndex).Nummer
                    Dim lngRecordNr As Long = CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))(intListIndex).RecordNr
                    If CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MA_Nummer <> strMitarbeiterNummer Then
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MA_Nummer = strMitarbeiterNummer
                    End If
                    If CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MitarbeiterRecNr <> lngRecordNr Then
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MitarbeiterRecNr = lngRecordNr
                    End If
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Moves SelectedItem to the row of the new current cell. Most handlers here, such as the F5
    ''' pickers, the reset link and StartStundenerfassung, read the row they change from
    ''' SelectedItem.
    ''' </summary>
    Private Sub Evt_radgrdLohnwerte_CurrentCellChanged(sender As Object, e As GridViewCurrentCellChangedEventArgs) Handles radgrdLohnwerte.CurrentCellChanged
        Try
            If Not IsNothing(e.NewCell) Then
                radgrdLohnwerte.SelectedItem = CType(e.NewCell.DataContext, DataObjectLohnwertErfassung)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Enter moves the current cell along a fixed column order, and F5 on the project or employee
    ''' column opens a search list. Setting e.Handled stops the grid's own Enter handling, which
    ''' would otherwise act as well.
    ''' </summary>
    Private Sub Evt_radgrdLohnwerte_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radgrdLohnwerte.PreviewKeyDown
        Dim colNext As Telerik.Windows.Controls.GridViewColumn = Nothing
        Try
            If Not IsNothing(radgrdLohnwerte.CurrentColumn) Then
                Dim strColumn As String = radgrdLohnwerte.CurrentColumn.Name

                If e.Key = Key.Return Then
                    ' With no rows, Enter is left unhandled, so the grid's default behaviour
                    ' applies.
                    If CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Count = 0 Then
                        Exit Sub
                    End If
                    e.Handled = True

                    Dim objLohnwert As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung)
                    ' Without a selected row, the first row of the source list is the row the move
                    ' starts from.
                    If IsNothing(objLohnwert) Then
                        objLohnwert = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))(0)
                    End If

                    Dim bolSkipRow As Boolean = False
                    ' The Enter order is date, project, project type, number, employee, HH:MM,
                    ' decimal hours, wage type info, then the next row. From date and from project
                    ' type, columns hidden by SetFilter are skipped. Example: with an employee
                    ' filter, number and employee are hidden, so Enter on project type goes
                    ' straight to decimal hours. Enter on the activity column also goes to the
                    ' next row, and any other column sends the cursor to column 0.
                    Select Case strColumn
                        Case "radgrdcolDatum"
                            If radgrdcolProjekt.IsVisible Then
                                colNext = radgrdcolProjekt
                            Else
                                colNext = radgrdcolPrjRep
                            End If
                        Case "radgrdcolProjekt"
                            colNext = radgrdcolPrjRep
                        Case "radgrdcolPrjRep"
                            If radgrdcolNummer.IsVisible Then
                                colNext = radgrdcolNummer
                            ElseIf radgrdcolMitarbeiter.IsVisible Then
                                colNext = radgrdcolMitarbeiter
                            Else
                                colNext = radgrdcolStundenDez
                            End If
                        Case "radgrdcolNummer"
                            colNext = radgrdcolMitarbeiter
                        Case "radgrdcolMitarbeiter"
                            colNext = radgrdcolStundenHHMM
                        Case "radgrdcolStundenDez"
                            colNext = radgrdcolLohnartenInfo
                        Case "radgrdcolTätigkeit"
                            bolSkipRow = True
                        Case "radgrdcolStundenHHMM"
                            colNext = radgrdcolStundenDez
                        Case "radgrdcolLohnartenInfo"
                            colNext = radgrdcolStundenDez
                            bolSkipRow = True
                        Case Else
                            colNext = radgrdLohnwerte.Columns(0)
                    End Select

                    ' Only the HH:MM column opens its editor at once; any other target column just
                    ' becomes current.
                    If bolSkipRow Then
                        SkipNextRow(objLohnwert.GUID)
                    Else
                        Dim cellInfo As New GridViewCellInfo(objLohnwert, colNext, radgrdLohnwerte)
                        radgrdLohnwerte.CurrentCellInfo = cellInfo
                        If colNext.Name = "radgrdcolStundenHHMM" Then
                            radgrdLohnwerte.BeginEdit()
                        End If
                    End If

                ElseIf e.Key = Key.F5 Then
                    ' F5 first sets the row to list position 0 and rebinds, then the picker
                    ' overwrites the row with the user's choice. If the search is cancelled, the
                    ' row keeps the first project or employee in the list. Afterwards the cursor
                    ' moves on to project type, or to decimal hours, and editing starts.
                    Select Case strColumn
                        Case "radgrdcolProjekt"
                            CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexProjekt = 0
                            radgrdLohnwerte.Rebind()
                            ProjektByF5(False)
                            Dim objSelectedProjekt As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung)
                            Dim cellInfoProjekt As New GridViewCellInfo(objSelectedProjekt, radgrdcolPrjRep, radgrdLohnwerte)
                            radgrdLohnwerte.CurrentCellInfo = cellInfoProjekt
                            radgrdLohnwerte.BeginEdit()
                        Case "radgrdcolMitarbeiter"
                            CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter = 0
                            radgrdLohnwerte.Rebind()
                            MitarbeiterByF5(False)
                            Dim objSelectedMitarbeiter As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung)
                            Dim cellInfoMitarbeiter As New GridViewCellInfo(objSelectedMitarbeiter, radgrdcolStundenDez, radgrdLohnwerte)
                            radgrdLohnwerte.CurrentCellInfo = cellInfoMitarbeiter
                            radgrdLohnwerte.BeginEdit()
                    End Select
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Add inserts a copy of a reference row right below it. The reference row is the selected row,
    ''' else the first row, else a new blank row that SetEmptyItem puts in place of the empty list.
    ''' Delete removes the selected row through DeleteItem.
    ''' </summary>
    Private Sub Evt_radmnuitmAddDelete_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmAdd.Click, radmnuitmDelete.Click
        Try
            If TypeOf sender Is RadMenuItem Then
                If CType(sender, RadMenuItem).Name = "radmnuitmAdd" Then
                    Dim strGUID As String
                    If Not IsNothing(radgrdLohnwerte.SelectedItem) Then
                        strGUID = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).GUID
                    ElseIf CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Count > 0 Then
                        strGUID = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))(0).GUID
                    Else
                        strGUID = SetEmptyItem(Date.Today, "", "")
                    End If

                    ' ItemsSource is read again here, so after SetEmptyItem the lookup finds the
                    ' new blank row in the list that call put in place.
                    Dim objSource As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Find(Function(fc) fc.GUID = strGUID)

                    ' Position of the reference row in the source list. The copy is inserted at
                    ' the next index: a reference row at index 2 puts the copy at index 3 and
                    ' pushes the later rows down.
                    Dim intInsertIndex As Integer = 0
                    For i As Integer = 0 To CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Count - 1
                        If CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))(i).GUID = strGUID Then
                            intInsertIndex = i
                            Exit For
                        End If
                    Next

                    If Not IsNothing(objSource) Then
                        Dim strNewGUID As String = Guid.NewGuid.ToString
                        ' The employee position is carried over only while an employee filter is
                        ' active. Otherwise the copy starts at -1, and RemoveEmptyItems drops it
                        ' on save unless an employee is chosen. MA_Nummer stays empty either way
                        ' until CompleteValues fills it from the position.
                        Dim intListIndexMitarbeiter As Integer = -1
                        If Not String.IsNullOrEmpty(_FilterNummer) Then
                            intListIndexMitarbeiter = objSource.ListIndexMitarbeiter
                        End If

                        Dim objNew As New DataObjectLohnwertErfassung With {
                            .Datum = objSource.Datum,
                            .GUID = strNewGUID,
                            .ListIndexMitarbeiter = intListIndexMitarbeiter,
                            .ListIndexPrjTyp = objSource.ListIndexPrjTyp,
                            .ListIndexProjekt = objSource.ListIndexProjekt,
                            .MA_Nummer = String.Empty,
                            .MitarbeiterList = objSource.MitarbeiterList,
                            .PrjList = objSource.PrjList,
                            .PrjNr = objSource.PrjNr,
                            .PrjTypen = objSource.PrjTypen,
                            .StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(True, False),
                            .StundenGesamt = 0,
                            .StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(0),
                            .Tätigkeit = "",
                            .KommtGehtVisibility = Visibility.Collapsed,
                            .ImpoZeitApp = False,
                            .Changed = True}

                        ' Copies the reference row's hours for each wage type, matched by Nummer,
                        ' so the copy starts with the same booking. StdGesamtIsEnabled is False
                        ' when more than one wage type has hours: 4 and 2 hours on two types give
                        ' a total of 6 and disable direct entry of the total.
                        For Each objLohnart As DataObjectLohnart In objNew.StundenLohnartVerbucht
                            Dim objLohnartSource As DataObjectLohnart = objSource.StundenLohnartVerbucht.Find(Function(fc) fc.Nummer = objLohnart.Nummer)
                            objLohnart.Bezeichnung = objLohnartSource.Bezeichnung
                            objLohnart.Nummer = objLohnartSource.Nummer
                            objLohnart.RecordNr = objLohnartSource.RecordNr
                            objLohnart.Stunden = objLohnartSource.Stunden
                        Next

                        objNew.StundenGesamt = GetStundenGesamt(objNew.StundenLohnartVerbucht)
                        If objNew.StundenLohnartVerbucht.FindAll(Function(fc) fc.Stunden <> 0).Count > 1 Then
                            objNew.StdGesamtIsEnabled = False
                        Else
                            objNew.StdGesamtIsEnabled = True
                        End If

                        ' Insert plus Rebind shows the copy. The copy is then selected and its
                        ' column 0 opened for editing.
                        CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Insert(intInsertIndex + 1, objNew)
                        radgrdLohnwerte.Rebind()
                        radgrdLohnwerte.SelectedItem = objNew

                        Dim cellInfo As New GridViewCellInfo(objNew, radgrdLohnwerte.Columns(0), radgrdLohnwerte)
                        radgrdLohnwerte.CurrentCellInfo = cellInfo
                        radgrdLohnwerte.BeginEdit()
                    End If

                ElseIf CType(sender, RadMenuItem).Name = "radmnuitmDelete" Then
                    ' Delete needs a selected row; without one the user is asked to mark the entry
                    ' first.
                    If Not IsNothing(radgrdLohnwerte.SelectedItem) Then
                        Dim strGUIDDelete As String = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).GUID
                        DeleteItem(strGUIDDelete)
                    Else
                        MessageBox.Show("Bitte markieren Sie den Eintrag der gelöscht werden soll.", "Löschen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the text each masked time input holds when it gains focus, chosen by the control's
    ''' name. Inputs with any other name are ignored.
    ''' </summary>
    Private Sub Evt_radmskZeitKommtGeht_GotFocus(sender As Object, e As RoutedEventArgs)
        Try
            Dim mskInput As RadMaskedDateTimeInput = CType(sender, RadMaskedDateTimeInput)
            Select Case mskInput.Name
                Case "radmskZeitKommt"
                    _KommtMerker = mskInput.Text
                Case "radmskZeitGeht"
                    _GehtMerker = mskInput.Text
                Case "radmskStundenHHMM"
                    _StdHHMMMerker = mskInput.Text
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radmskZeitKommtGeht_LostFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' The Tag holds the row GUID. When more than one wage type carries hours, StdGesamtIsEnabled
    ''' is False, and focusing the decimal total shows a notice that it cannot be edited directly.
    ''' Focus itself is not prevented.
    ''' </summary>
    Private Sub Evt_radnumStundenDez_GotFocus(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadNumericUpDown Then
                Dim strGUID As String = CStr(CType(sender, RadNumericUpDown).Tag)
                Dim objLohnwert As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Find(Function(fc) fc.GUID = strGUID)
                If Not IsNothing(objLohnwert) AndAlso Not objLohnwert.StdGesamtIsEnabled Then
                    MessageBox.Show("Sie können den Wert nicht direkt bearbeiten da Buchungen auf mehrere Lohnarten vorgenommen wurden.", "", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radnumStundenDez_LostFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' Loaded can fire each time the control re-enters the visual tree. The work runs only while
    ''' the main window's Stundenerfassung tab is selected, and each run resets the filters through
    ''' InitControls and reloads the rows. Unlike the Load button, it does not call CheckChanges
    ''' first.
    ''' </summary>
    Private Sub Evt_Stundenerfassung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            If CType(My.Application.MainWindow, Main).radtabitmStundenerfassung.IsSelected Then
                InitControls()
                SetFilter()
                GetDataStundenErfassung()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' A change exists when any row has Changed set or when a deletion is queued. Yes runs the same
    ''' sequence as the OK button: drop incomplete rows, resolve positions, save. No only clears the
    ''' flags and the deletion queue and leaves the edited rows in the grid; the callers replace
    ''' them right after.
    ''' </summary>
    Public Sub CheckChanges()
        Try
            Dim bolChanged As Boolean = False
            Dim lstLohnwerte As List(Of DataObjectLohnwertErfassung) = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
            If lstLohnwerte.FindAll(Function(fc) fc.Changed).Count > 0 Then
                bolChanged = True
            ElseIf _LohnwerteDeleted.Count > 0 Then
                bolChanged = True
            End If

            If bolChanged Then
                If MessageBox.Show("Die Lohnwerte wurden geändert." & vbCrLf & "Wollen Sie die Änderungen jetzt übernehmen?", "Prüfe Änderungen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    RemoveEmptyItems()
                    CompleteValues()
                    SetDataStundenErfassung()
                Else
                    ResetChangedFlags()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first row whose project number, employee number and date occur together in more
    ''' than one row, for example two rows for employee 12 on the same project and day. It then sets
    ''' pstrInfoText, selects that row, scrolls to it and returns True. A duplicate whose employee
    ''' number is not in AppSettings.Mitarbeiter is passed over. It returns False when nothing is
    ''' found, and also after an exception.
    ''' </summary>
    Private Function CheckMehrfachZuordnungMitarbeiter(ByRef pstrInfoText As String) As Boolean
        Try
            For Each objLohnwert As DataObjectLohnwertErfassung In CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
                Dim strPrjNr As String = objLohnwert.PrjNr
                Dim strNummer As String = objLohnwert.MA_Nummer
                Dim datDatum As Date = objLohnwert.Datum
                If CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).FindAll(Function(fc) fc.PrjNr = strPrjNr And fc.MA_Nummer = strNummer And fc.Datum = datDatum).Count > 1 Then
                    Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(fc) fc.Nummer = strNummer)
                    If Not IsNothing(objMitarbeiter) Then
                        pstrInfoText = "Mitarbeiter: " & objMitarbeiter.Name1 & " wurde in Projekt: " & strPrjNr & " am: " & datDatum.ToString("dd.MM.yy") & " mehrfach zugeordnet."
                        radgrdLohnwerte.SelectedItem = objLohnwert
                        radgrdLohnwerte.ScrollIntoView(objLohnwert)
                        Return True
                    End If
                End If
            Next
            Return False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Turns the three list positions of every row back into stored values. ListIndexMitarbeiter
    ''' becomes MA_Nummer and MitarbeiterRecNr, ListIndexProjekt becomes PrjNr, and ListIndexPrjTyp
    ''' becomes Reparatur (0 means project, any higher index means repair). A position of -1 leaves
    ''' that value as it was.
    ''' </summary>
    Private Sub CompleteValues()
        Dim lstLohnwerte As List(Of DataObjectLohnwertErfassung)
        Try
            lstLohnwerte = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
            For Each objLohnwert As DataObjectLohnwertErfassung In lstLohnwerte
                If objLohnwert.ListIndexMitarbeiter >= 0 Then
                    Dim objMitarbeiter As DataObjectMitarbeiter = CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))(objLohnwert.ListIndexMitarbeiter)
                    objLohnwert.MA_Nummer = objMitarbeiter.Nummer
                    objLohnwert.MitarbeiterRecNr = objMitarbeiter.RecordNr
                End If
                If objLohnwert.ListIndexProjekt >= 0 Then
                    ' PrjNr receives the _PrjList display text built by InitControls: the project
                    ' number, a CR-LF and the search term. SetLohnwerteToTagesplanung cuts it back
                    ' at the first CR-LF.
                    Dim objProjekt As DataObjectProjekt = CType(radgrdcolProjekt.ItemsSource, List(Of DataObjectProjekt))(objLohnwert.ListIndexProjekt)
                    objLohnwert.PrjNr = objProjekt.PrjNr
                End If
                If objLohnwert.ListIndexPrjTyp >= 0 Then
                    If objLohnwert.ListIndexPrjTyp = 0 Then
                        objLohnwert.Reparatur = False
                    Else
                        objLohnwert.Reparatur = True
                    End If
                End If
            Next
            ' Assigning the same list again and rebinding refreshes the cells with the resolved
            ' values.
            With radgrdLohnwerte
                .ItemsSource = lstLohnwerte
                .Rebind()
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row with the given GUID and queues its RecordNr for the next save. Rows created
    ''' in this view are queued as well; rows from SetEmptyItem carry RecordNr 0. An unknown GUID
    ''' changes nothing. When the last row goes, a blank row keeps the grid editable; it is dated
    ''' with the from-date, or with today when no from-date is set.
    ''' </summary>
    Private Sub DeleteItem(pstrGUIDDelete As String)
        Try
            Dim lstLohnwerte As List(Of DataObjectLohnwertErfassung) = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
            Dim objDelete As DataObjectLohnwertErfassung = lstLohnwerte.Find(Function(fc) fc.GUID = pstrGUIDDelete)
            If Not IsNothing(objDelete) Then
                _LohnwerteDeleted.Add(objDelete.RecordNr)
                lstLohnwerte.Remove(objDelete)
                radgrdLohnwerte.ItemsSource = lstLohnwerte

                Dim datDefault As Date = Date.Today
                If Not IsNothing(raddtpZeitraumVon.SelectedDate) Then
                    datDefault = raddtpZeitraumVon.SelectedDate.Value
                End If
                If lstLohnwerte.Count = 0 Then
                    SetEmptyItem(datDefault, "", "")
                End If
                radgrdLohnwerte.Rebind()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rows for the current filters and date range, works out each row's list positions
    ''' and notes, and puts the cursor on the first row's date cell in edit mode. RegisterChanges is
    ''' False during the load and True afterwards, and the deletion queue starts empty.
    ''' </summary>
    Private Sub GetDataStundenErfassung()
        Dim strPrjNr As String = String.Empty
        Dim strNummer As String = String.Empty
        Dim strErrorMessage As String
        Dim cellInfo As GridViewCellInfo
        Try
            ' A reversed range or a missing from-date stops the load. When only the to-date is
            ' empty, the comparison yields Nothing, which If treats as False, so the load goes on
            ' and the to-date is set to the from-date below.
            If raddtpZeitraumVon.SelectedDate > raddtpZeitraumBis.SelectedDate Or IsNothing(raddtpZeitraumVon.SelectedDate) Then
                MessageBox.Show("ungültiger Zeitraum (von-bis).", "prüfe Eingabeparameter...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                raddtpZeitraumVon.Focus()
                Exit Sub
            End If
            If IsNothing(raddtpZeitraumBis.SelectedDate) Then
                raddtpZeitraumBis.SelectedDate = raddtpZeitraumVon.SelectedDate
            End If

            Me.Cursor = Cursors.Wait

            If Not IsNothing(_FilterPrjNr) Then
                strPrjNr = _FilterPrjNr
            End If
            If Not IsNothing(_FilterNummer) Then
                strNummer = _FilterNummer
            End If

            _LohnwerteDeleted = New List(Of Long)
            Settings.RegisterChanges = False

            strErrorMessage = ""
            _Lohnwerte = PlanData.ProjektData.GetDataLohnwerteKomfort(strPrjNr, raddtpZeitraumVon.SelectedDate.Value, raddtpZeitraumBis.SelectedDate.Value, strNummer, strErrorMessage)
            ' A back end error is shown but does not stop the load; whatever list came back is
            ' processed.
            If Not String.IsNullOrEmpty(strErrorMessage) Then
                Dim strMessage As String = "Fehler beim Laden der Lohnwerte."
                CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", strMessage & vbCrLf & vbCrLf & strErrorMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
            End If

            For Each objLohnwert As DataObjectLohnwertErfassung In _Lohnwerte
                ' Projects are matched on the raw number in Notizen together with the repair flag.
                ' A row on project 99999999, which the code labels Standardprojekt, gets a summary
                ' of its booked hours instead: one line such as "3.50 Std. auf Lohnart: " plus the
                ' type name for each wage type with more than zero hours. Other projects missing
                ' from the planner list get a note.
                objLohnwert.ListIndexProjekt = GetListIndexProjekt(objLohnwert.PrjNr, objLohnwert.Reparatur)
                If objLohnwert.PrjNr = "99999999" Then
                    Dim strInfo As String = String.Empty
                    For Each objLohnart As DataObjectLohnart In objLohnwert.StundenLohnartVerbucht
                        If objLohnart.Stunden > 0 Then
                            strInfo = strInfo & objLohnart.Stunden.ToString("0.00") & " Std. auf Lohnart: " & objLohnart.Bezeichnung & vbCrLf
                        End If
                    Next
                    objLohnwert.ZusatzInfo = "Standardprojekt " & vbCrLf & If(String.IsNullOrEmpty(strInfo), String.Empty, strInfo)
                ElseIf objLohnwert.ListIndexProjekt < 0 Then
                    objLohnwert.ZusatzInfo = "Projekt: " & objLohnwert.PrjNr & " liegt im Planer nicht vor (VelveLor?)"
                End If
                objLohnwert.ListIndexMitarbeiter = GetListIndexMitarbeiter(objLohnwert.MA_Nummer)
                ' Position in GetPrjTypen: 0 is project, 1 is repair.
                objLohnwert.ListIndexPrjTyp = If(objLohnwert.Reparatur, 1, 0)
            Next

            _Lohnwerte.Sort(AddressOf DataObjectLohnwertErfassung.SortByDatumPrjNr)
            radgrdLohnwerte.ItemsSource = _Lohnwerte

            ' An empty result gets a blank row prefilled with the filter project and employee.
            ' Because of that, the list always has a first row when the cursor is placed on it
            ' below.
            If _Lohnwerte.Count = 0 Then
                SetEmptyItem(raddtpZeitraumVon.SelectedDate.Value, strPrjNr, strNummer)
            End If

            Settings.RegisterChanges = True
            radgrdLohnwerte.IsEnabled = True

            cellInfo = New GridViewCellInfo(CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))(0), radgrdcolDatum, radgrdLohnwerte)
            radgrdLohnwerte.CurrentCellInfo = cellInfo
            radgrdLohnwerte.BeginEdit()

            Me.Cursor = Nothing
        Catch ex As Exception
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns -1 when no number matches, like GetListIndexProjekt, so a row with an unknown
    ''' employee number shows no employee and is dropped by RemoveEmptyItems. It returns 0
    ''' after an exception.
    ''' </summary>
    Private Function GetListIndexMitarbeiter(pstrNummer As String) As Integer
        Dim intIndex As Integer = -1
        Try
            Dim lstMitarbeiter As List(Of DataObjectMitarbeiter) = CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))
            ' Compares the exact Nummer string, so 12 does not find 0012 here, unlike the integer
            ' comparison after the number column is edited.
            Dim objMitarbeiter As DataObjectMitarbeiter = lstMitarbeiter.Find(Function(fc) fc.Nummer = pstrNummer)
            If Not IsNothing(objMitarbeiter) Then
                intIndex = lstMitarbeiter.IndexOf(objMitarbeiter)
            End If
            Return intIndex
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    Private Function GetListIndexProjekt(pstrPrjNr As String, pbolReparatur As Boolean) As Integer
        Dim intIndex As Integer = 0
        Try
            Dim lstProjekte As List(Of DataObjectProjekt) = CType(radgrdcolProjekt.ItemsSource, List(Of DataObjectProjekt))
            ' Notizen holds the raw number (see InitControls), and Reparatur must match too, so
            ' the same number as project and as repair are separate entries. The result is -1 when
            ' nothing matches and 0 after an exception.
            Dim objProjekt As DataObjectProjekt = lstProjekte.Find(Function(fc) fc.Notizen = pstrPrjNr And fc.Reparatur = pbolReparatur)
            If Not IsNothing(objProjekt) Then
                intIndex = lstProjekte.IndexOf(objProjekt)
            Else
                intIndex = -1
            End If
            Return intIndex
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Indexes 0 and 1 are the values ListIndexPrjTyp takes. CompleteValues maps 0 to Reparatur
    ''' False and 1 to True, and GetDataStundenErfassung maps the other way.
    ''' </summary>
    Private Function GetPrjTypen() As List(Of DataObjectPrjTyp)
        Return New List(Of DataObjectPrjTyp) From {
            New DataObjectPrjTyp With {.Index = 0, .Bezeichnung = "Projekt"},
            New DataObjectPrjTyp With {.Index = 1, .Bezeichnung = "Reparatur"}}
    End Function

    ''' <summary>
    ''' Sums the hours of all wage types: 2.5 and 1.25 give 3.75. An empty list gives 0, and so does
    ''' an exception, because the function then falls through to its default value.
    ''' </summary>
    Private Function GetStundenGesamt(Stundenauflistung As List(Of DataObjectLohnart)) As Double
        Dim dblStunden As Double
        Try
            dblStunden = 0
            For Each objLohnart As DataObjectLohnart In Stundenauflistung
                dblStunden += objLohnart.Stunden
            Next
            Return dblStunden
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Prepares the view before any load. It clears the filters, fills the filter and column lists,
    ''' and disables the grid until GetDataStundenErfassung enables it. It also sets both dates to
    ''' AppSettings.SelectedDate.
    ''' </summary>
    Public Sub InitControls()
        Dim intIndex As Integer = 0
        Dim strErrorMessage As String
        Try
            _FilterNummer = Nothing
            _FilterPrjNr = Nothing

            radacbFilterProjekt.SearchText = String.Empty
            radacbFilterProjekt.ItemsSource = AppSettings.ProjektList
            radacbFilterProjekt.SelectedItem = Nothing

            radacbFilterMitarbeiter.SearchText = String.Empty
            radacbFilterMitarbeiter.ItemsSource = AppSettings.Mitarbeiter
            radacbFilterMitarbeiter.SelectedItem = Nothing

            strErrorMessage = ""
            _PrjList = PlanData.ProjektData.GetDataProjektAuswahl(strErrorMessage, False, False)
            ' Each project keeps its raw number in Notizen and gets the number and search term on
            ' two lines in PrjNr; a missing search term becomes an empty second line. Index is the
            ' project's position. Rows store positions in this list, so its order must not change
            ' between loading and saving.
            For Each objProjekt As DataObjectProjekt In _PrjList
                objProjekt.Notizen = objProjekt.PrjNr
                objProjekt.PrjNr = objProjekt.PrjNr & vbCrLf & If(IsNothing(objProjekt.Suchbegriff), String.Empty, objProjekt.Suchbegriff)
                objProjekt.Index = intIndex
                intIndex += 1
            Next
            radgrdcolProjekt.ItemsSource = _PrjList

            intIndex = 0
            ' Index is written into the shared AppSettings.Mitarbeiter objects. That same list
            ' becomes the employee column source, so row positions refer to its current order.
            For Each objMitarbeiter As DataObjectMitarbeiter In AppSettings.Mitarbeiter
                objMitarbeiter.Index = intIndex
                intIndex += 1
            Next
            radgrdcolMitarbeiter.ItemsSource = AppSettings.Mitarbeiter

            radgrdcolPrjRep.ItemsSource = GetPrjTypen()

            radgrdLohnwerte.IsEnabled = False

            raddtpZeitraumVon.SelectedDate = AppSettings.SelectedDate
            raddtpZeitraumBis.SelectedDate = AppSettings.SelectedDate
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a single-choice search list of all employees with number and name. In filter mode it
    ''' returns the pick. Otherwise it writes the pick's number and list position into the selected
    ''' row and returns Nothing, which it also returns when the search is cancelled.
    ''' </summary>
    Private Function MitarbeiterByF5(Optional pbolFilter As Boolean = False) As DataObjectMitarbeiter
        Dim objResult As DataObjectMitarbeiter = Nothing
        Try
            Dim lstFields As New List(Of FindListUserControl.FieldInfo)
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "Nummer", .Header = "Nummer", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(70)})
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "Name1", .Header = "Name", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(400)})

            Dim lstResult As List(Of Object) = FindList.ShowFindList(AppSettings.Mitarbeiter.OfType(Of Object).ToList, lstFields, "Mitarbeiterauswahl...", System.Windows.Controls.SelectionMode.Single, True, "", "", 600, 500, False, False, "", Nothing, False)
            If lstResult.Count > 0 Then
                Dim objMitarbeiter As DataObjectMitarbeiter = CType(lstResult(0), DataObjectMitarbeiter)
                If pbolFilter Then
                    Return objMitarbeiter
                End If

                Dim strNummer As String = objMitarbeiter.Nummer
                For i As Integer = 0 To CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter)).Count - 1
                    If CType(radgrdcolMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))(i).Nummer = strNummer Then
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).MA_Nummer = strNummer
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexMitarbeiter = i
                        radgrdLohnwerte.Rebind()
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Works like MitarbeiterByF5, but for projects, searched in AppSettings.ProjektList. Outside
    ''' filter mode the pick is located in the project column list through Notizen, the raw number.
    ''' The first entry with that number wins, whatever its repair flag. A project absent from that
    ''' list leaves the row unchanged.
    ''' </summary>
    Private Function ProjektByF5(Optional pbolFilter As Boolean = False) As DataObjectProjekt
        Dim objResult As DataObjectProjekt = Nothing
        Try
            Dim lstFields As New List(Of FindListUserControl.FieldInfo)
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(70)})
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(200)})
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "Kunde", .Header = "Kunde", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(200)})
            lstFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(200)})

            Dim lstResult As List(Of Object) = FindList.ShowFindList(AppSettings.ProjektList.OfType(Of Object).ToList, lstFields, "Projektauswahl...", System.Windows.Controls.SelectionMode.Single, True, "", "", 700, 600, False, False, "", Nothing, False)
            If lstResult.Count > 0 Then
                Dim objProjekt As DataObjectProjekt = CType(lstResult(0), DataObjectProjekt)
                If pbolFilter Then
                    Return objProjekt
                End If

                Dim strPrjNr As String = objProjekt.PrjNr
                For i As Integer = 0 To CType(radgrdcolProjekt.ItemsSource, List(Of DataObjectProjekt)).Count - 1
                    If CType(radgrdcolProjekt.ItemsSource, List(Of DataObjectProjekt))(i).Notizen = strPrjNr Then
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).PrjNr = strPrjNr
                        CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).ListIndexProjekt = i
                        radgrdLohnwerte.Rebind()
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Drops every row without an employee, and every row without a project position unless its
    ''' PrjNr is 99999999. Example: a row with employee index 3 and project index -1 survives only
    ''' with that number. The scan restarts after each removal, because a List must not change while
    ''' For Each enumerates it.
    ''' </summary>
    Private Sub RemoveEmptyItems()
        Dim bolRemoved As Boolean
        Try
            Do
                bolRemoved = False
                For Each objLohnwert As DataObjectLohnwertErfassung In CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
                    If objLohnwert.ListIndexMitarbeiter = -1 Or objLohnwert.ListIndexProjekt = -1 Then
                        If objLohnwert.ListIndexMitarbeiter = -1 OrElse objLohnwert.ListIndexProjekt <> -1 OrElse objLohnwert.PrjNr <> "99999999" Then
                            CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Remove(objLohnwert)
                            bolRemoved = True
                            Exit For
                        End If
                    End If
                Next
            Loop While bolRemoved
            radgrdLohnwerte.Rebind()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears Changed on every row and empties the deletion queue, so CheckChanges finds nothing to
    ''' report afterwards. Rows already removed from the grid stay removed.
    ''' </summary>
    Private Sub ResetChangedFlags()
        Try
            For Each objLohnwert As DataObjectLohnwertErfassung In CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
                objLohnwert.Changed = False
            Next
            _LohnwerteDeleted.Clear()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the row with that GUID; an unknown GUID leaves the selection unchanged.
    ''' </summary>
    Private Sub SelectRow(pstrGUID As String)
        Try
            Dim objLohnwert As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Find(Function(fc) fc.GUID = pstrGUID)
            If Not IsNothing(objLohnwert) Then
                radgrdLohnwerte.SelectedItem = objLohnwert
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the rows and the queued deletions. It then rechecks the post-calculation for each date
    ''' and project the back end returns in lstNachkalkulation, and, when the back end reported no
    ''' error, clears the changed flags and the deletion queue.
    ''' </summary>
    Private Sub SetDataStundenErfassung()
        Dim strErrorMessage As String
        Dim lstNachkalkulation As List(Of String)
        Try
            strErrorMessage = ""
            radgrdLohnwerte.Rebind()
            lstNachkalkulation = New List(Of String)
            PlanData.ProjektData.SetDataLohnwerteKomfort(CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)), _LohnwerteDeleted, lstNachkalkulation, strErrorMessage)
            If Not String.IsNullOrEmpty(strErrorMessage) Then
                MessageBox.Show("Fehler: " & strErrorMessage & " in Modul:Stundenerfassung.SetDataStundenErfassung", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
            End If

            If lstNachkalkulation.Count > 0 Then
                For Each strEintrag As String In lstNachkalkulation
                    ' In each entry, the text before the first semicolon is the date. The text
                    ' after it starts with a type letter followed by the project number: R123
                    ' gives project 123 with Reparatur True, and any other first letter gives
                    ' False. A date that does not parse leaves datDatum at its default value.
                    Dim strDatum As String = strEintrag.Split(";"c)(0)
                    Dim strProjekt As String = strEintrag.Split(";"c)(1)
                    Dim datDatum As Date
                    Date.TryParse(strDatum, datDatum)
                    Dim lstInfo As New List(Of String)
                    Dim lstCheckBoxes As New List(Of System.Windows.Controls.CheckBox)
                    Dim strPrjNr As String = Mid(strProjekt, 2)
                    Dim bolReparatur As Boolean = Left(strProjekt, 1) = "R"
                    PlanBZPData.CheckNachkalkulationProjektdaten(datDatum, datDatum, lstInfo, lstCheckBoxes, strPrjNr, bolReparatur)
                Next
            End If

            ' When the back end reported an error, the flags and deletions stay pending, so
            ' CheckChanges asks again the next time.
            If String.IsNullOrEmpty(strErrorMessage) Then ResetChangedFlags()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces ItemsSource with a new list holding only this row, so any rows already in the grid
    ''' drop out of it. Callers use it when the list is empty. Returns the new row's GUID, or
    ''' Nothing after an exception.
    ''' </summary>
    Private Function SetEmptyItem(Optional pdatDefault As Date = Nothing, Optional pstrPrjNr As String = "", Optional pstrNummer As String = "") As String
        If IsNothing(pdatDefault) Then
            pdatDefault = Date.Today
        End If

        Dim strGUID As String = Guid.NewGuid.ToString
        Try
            Dim lstLohnwerte As New List(Of DataObjectLohnwertErfassung)

            Dim intListIndexMitarbeiter As Integer = -1
            If Not String.IsNullOrEmpty(pstrNummer) Then
                ' An unknown filter employee number yields index -1 here, as explained at
                ' GetListIndexMitarbeiter.
                intListIndexMitarbeiter = GetListIndexMitarbeiter(pstrNummer)
            End If

            Dim intListIndexProjekt As Integer = -1
            If Not String.IsNullOrEmpty(pstrPrjNr) Then
                ' The filter project is looked up as a normal project, never as a repair, which
                ' matches the ListIndexPrjTyp 0 set below.
                intListIndexProjekt = GetListIndexProjekt(pstrPrjNr, False)
            End If

            ' Changed is True, so a blank row on its own makes CheckChanges ask about saving. On
            ' save, RemoveEmptyItems drops the row unless it has an employee and either a project
            ' position or the project number 99999999.
            lstLohnwerte.Add(New DataObjectLohnwertErfassung With {
                .Datum = pdatDefault,
                .PrjNr = pstrPrjNr,
                .MA_Nummer = pstrNummer,
                .GUID = strGUID,
                .PrjTypen = Nothing,
                .ListIndexPrjTyp = 0,
                .ListIndexMitarbeiter = intListIndexMitarbeiter,
                .ListIndexProjekt = intListIndexProjekt,
                .StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(True, False),
                .StundenGesamt = 0,
                .StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(0),
                .RecordNr = 0,
                .Tätigkeit = String.Empty,
                .Changed = True,
                .KommtGehtVisibility = Visibility.Collapsed,
                .ImpoZeitApp = False,
                .StdGesamtIsEnabled = True})

            radgrdLohnwerte.ItemsSource = lstLohnwerte
            radgrdLohnwerte.Rebind()

            Return strGUID
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Copies the filter controls into the filter fields and hides the columns a filter makes
    ''' redundant: a project filter hides the project column, and an employee filter hides the
    ''' number and employee columns. Enter navigation and the Add and SkipNextRow copies depend on
    ''' these settings.
    ''' </summary>
    Private Sub SetFilter()
        Try
            _FilterPrjNr = Nothing
            radgrdcolProjekt.IsVisible = True
            Dim objProjekt As DataObjectProjekt = CType(radacbFilterProjekt.SelectedItem, DataObjectProjekt)
            If Not IsNothing(objProjekt) Then
                radgrdcolProjekt.IsVisible = False
                ' ProjektList items carry the raw project number in PrjNr; ProjektByF5 compares
                ' that same value with Notizen.
                _FilterPrjNr = objProjekt.PrjNr
            End If

            _FilterNummer = Nothing
            radgrdcolNummer.IsVisible = True
            radgrdcolMitarbeiter.IsVisible = True
            Dim objMitarbeiter As DataObjectMitarbeiter = CType(radacbFilterMitarbeiter.SelectedItem, DataObjectMitarbeiter)
            If Not IsNothing(objMitarbeiter) Then
                radgrdcolNummer.IsVisible = False
                radgrdcolMitarbeiter.IsVisible = False
                _FilterNummer = objMitarbeiter.Nummer
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the rows on screen into the planning data. Each row's employee gets a position in the
    ''' row's project, created when missing, and that position's hours are overwritten per wage type
    ''' with the row's hours. Then each distinct project is saved once for AppSettings.SelectedDate.
    ''' Several rows for the same project and employee write to the same position, so the last of
    ''' them in list order sets its hours.
    ''' </summary>
    Public Sub SetLohnwerteToTagesplanung()
        Dim lstPrjNr As List(Of String)
        Try
            lstPrjNr = New List(Of String)

            For Each objLohnwert As DataObjectLohnwertErfassung In CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung))
                ' Cuts the number at the first CR-LF, undoing the two-line display text that
                ' CompleteValues copied into PrjNr.
                Dim strPrjNr As String = objLohnwert.PrjNr.Trim
                If strPrjNr.Contains(vbCrLf) Then
                    strPrjNr = strPrjNr.Substring(0, strPrjNr.IndexOf(vbCrLf)).Trim
                End If
                If lstPrjNr.IndexOf(strPrjNr) < 0 Then
                    lstPrjNr.Add(strPrjNr)
                End If

                ' A project not yet in AppSettings.Projekte is copied from
                ' AppSettings.ProjektList, using public declared instance properties only, with an
                ' empty position list, and is then looked up again.
                Dim objProjekt As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc) fc.PrjNr = strPrjNr)
                If IsNothing(objProjekt) Then
                    Dim objProjektAuswahl As DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc) fc.PrjNr = strPrjNr)
                    If Not IsNothing(objProjektAuswahl) Then
                        Dim objProjektNew As New DataObjectProjekt
                        objProjektNew.MapFrom(objProjektAuswahl, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                        objProjektNew.ItemsSource = New List(Of DataObjectProjektPosition)
                        AppSettings.Projekte.Add(objProjektNew)
                        objProjekt = AppSettings.Projekte.Find(Function(fc) fc.PrjNr = strPrjNr)
                    End If
                End If

                Dim lstPositionen As List(Of DataObjectProjektPosition) = objProjekt.ItemsSource
                Dim objPosition As DataObjectProjektPosition = lstPositionen.Find(Function(fc) fc.Nummer = objLohnwert.MA_Nummer)
                ' A missing employee position is created with a fresh wage type set; the loop
                ' below fills in the hours.
                If IsNothing(objPosition) Then
                    Dim objPositionNew As New DataObjectProjektPosition
                    objPositionNew.BL = False
                    objPositionNew.BZPGUID = Nothing
                    objPositionNew.ColBez1 = My.Settings.ProjektColHeader1
                    objPositionNew.ColBez2 = My.Settings.ProjektColHeader2
                    objPositionNew.FM_Index = 0
                    With objPositionNew
                        .GUID = Guid.NewGuid.ToString
                        .IsBLTLVisible = True
                        .NM = True
                        .Nummer = objLohnwert.MA_Nummer
                        .PrjNr = strPrjNr
                        .Projektzuordnung = ""
                        .ProjektzuordnungReparatur = False
                        .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(True, False)
                        .Stunden = 0
                        .TL = False
                        .Typ = Settings.PositionTyp.Mitarbeiter
                        .VM = True
                    End With
                    lstPositionen.Add(objPositionNew)
                    objPosition = lstPositionen.Find(Function(fc) fc.Nummer = objLohnwert.MA_Nummer)
                End If

                ' Wage types are matched by Nummer between the position and the row.
                For Each objLohnart As DataObjectLohnart In objPosition.StdLohnart
                    Dim objLohnartVerbucht As DataObjectLohnart = objLohnwert.StundenLohnartVerbucht.Find(Function(fc) fc.Nummer = objLohnart.Nummer)
                    objLohnart.Stunden = objLohnartVerbucht.Stunden
                Next
            Next

            ' Each project is saved only once, after all of its rows have been applied.
            For Each strProjektNr As String In lstPrjNr
                PlanData.ProjektData.SetDataProjekt(strProjektNr, False, AppSettings.SelectedDate, Nothing, Nothing, True)
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to column 0 of the row after the given one, in display order. On the last row it first
    ''' appends a copy with the same date, project, type and hours, and with the filter employee or
    ''' with no employee.
    ''' </summary>
    Private Sub SkipNextRow(pstrGUID As String)
        Try
            Dim strNextGUID As String = String.Empty

            ' Walks the grid's Items, the order the user sees, rather than the source list.
            For i As Integer = 0 To radgrdLohnwerte.Items.Count - 1
                Dim objLohnwert As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.Items(i), DataObjectLohnwertErfassung)
                If objLohnwert.GUID = pstrGUID Then
                    If i < radgrdLohnwerte.Items.Count - 1 Then
                        strNextGUID = CType(radgrdLohnwerte.Items(i + 1), DataObjectLohnwertErfassung).GUID
                        Exit For
                    End If

                    strNextGUID = Guid.NewGuid.ToString
                    Dim objNew As New DataObjectLohnwertErfassung With {
                        .Datum = objLohnwert.Datum,
                        .GUID = strNextGUID,
                        .ListIndexMitarbeiter = -1,
                        .ListIndexPrjTyp = objLohnwert.ListIndexPrjTyp,
                        .ListIndexProjekt = objLohnwert.ListIndexProjekt,
                        .MA_Nummer = String.Empty,
                        .PrjList = objLohnwert.PrjList,
                        .PrjNr = objLohnwert.PrjNr,
                        .PrjTypen = objLohnwert.PrjTypen,
                        .StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(True, False),
                        .StundenGesamt = 0,
                        .KommtGehtVisibility = Visibility.Collapsed,
                        .ImpoZeitApp = False,
                        .StdGesamtIsEnabled = True}

                    ' With an employee filter the employee columns are hidden, so the new row
                    ' takes the filter employee; its position is -1 if that number is not found in
                    ' the list.
                    If Not IsNothing(_FilterNummer) Then
                        objNew.MA_Nummer = _FilterNummer
                        objNew.ListIndexMitarbeiter = GetListIndexMitarbeiter(_FilterNummer)
                    End If

                    For Each objLohnart As DataObjectLohnart In objNew.StundenLohnartVerbucht
                        Dim objLohnartSource As DataObjectLohnart = objLohnwert.StundenLohnartVerbucht.Find(Function(fc) fc.Nummer = objLohnart.Nummer)
                        objLohnart.Bezeichnung = objLohnartSource.Bezeichnung
                        objLohnart.Nummer = objLohnartSource.Nummer
                        objLohnart.RecordNr = objLohnartSource.RecordNr
                        objLohnart.Stunden = objLohnartSource.Stunden
                    Next

                    objNew.StundenGesamt = GetStundenGesamt(objNew.StundenLohnartVerbucht)
                    ' Direct entry of the total is enabled only when at most one wage type has
                    ' hours, the same rule as in the Add handler.
                    objNew.StdGesamtIsEnabled = objNew.StundenLohnartVerbucht.FindAll(Function(fc) fc.Stunden <> 0).Count <= 1
                    CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Add(objNew)
                    radgrdLohnwerte.Rebind()
                    Exit For
                End If
            Next

            radgrdLohnwerte.CurrentColumn = radgrdLohnwerte.Columns(0)
            radgrdLohnwerte.SelectedItem = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Find(Function(fc) fc.GUID = strNextGUID)

            Dim objSelected As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung)
            Dim cellInfo As New GridViewCellInfo(objSelected, radgrdLohnwerte.Columns(0), radgrdLohnwerte)
            radgrdLohnwerte.CurrentCellInfo = cellInfo
            radgrdLohnwerte.BeginEdit()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the wage type dialog for the selected row. Unless the dialog is cancelled, it writes
    ''' the booked hours, the total, the HH:MM total and a summary text back to the row. It then
    ''' puts the cursor on the activity column in edit mode. Rows on project 99999999 are refused
    ''' with a notice.
    ''' </summary>
    Private Sub StartStundenerfassung()
        Dim wndStundenLohnart As StundenLohnart
        Try
            Dim strGUID As String = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).GUID
            Dim objLohnwert As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.ItemsSource, List(Of DataObjectLohnwertErfassung)).Find(Function(fc) fc.GUID = strGUID)
            If Not IsNothing(objLohnwert) AndAlso objLohnwert.PrjNr = "99999999" Then
                MessageBox.Show("Lohnwerte auf Standardprojekte erfassen Sie bitte direkt über die Tagesplanung (Detailansicht).", "", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Sub
            End If

            SelectRow(strGUID)

            wndStundenLohnart = New StundenLohnart
            wndStundenLohnart.Title = "Lohnwerte verbuchen..."
            wndStundenLohnart.ImpoZeitApp = objLohnwert.ImpoZeitApp
            wndStundenLohnart.StundenLohnartverbucht = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenLohnartVerbucht
            wndStundenLohnart.WindowStartupLocation = WindowStartupLocation.CenterScreen

            ' Rows marked ImpoZeitApp open read-only, with the dialog's OK button disabled.
            If objLohnwert.ImpoZeitApp Then
                MessageBox.Show("Diese Buchung wurde über die Muster ZeitApp erfasst." & vbCrLf & "Umbuchungen auf eine andere Lohnart bzw. (mehrere) Buchungen auf unterschiedliche Lohnarten sind nicht mehr möglich." & vbCrLf & "Im folgenden Fenster sind keine Korrekturen mehr möglich (nur Lesezugirff).", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                wndStundenLohnart.radgrdArbeitszeiten.IsReadOnly = True
                wndStundenLohnart.radbtnStundenerfassungOK.IsEnabled = False
            Else
                wndStundenLohnart.radgrdArbeitszeiten.IsReadOnly = False
                wndStundenLohnart.radbtnStundenerfassungOK.IsEnabled = True
            End If

            wndStundenLohnart.ShowDialog()

            If Not wndStundenLohnart.Cancel Then
                If wndStundenLohnart.ImpoZeitApp Then
                    Dim dblStunden As Double = 0
                    For Each objLohnart As DataObjectLohnart In wndStundenLohnart.StundenLohnartverbucht
                        If objLohnart.Stunden <> 0 Then
                            dblStunden += objLohnart.Stunden
                        End If
                    Next

                    ' For these rows the end time follows the booked hours. Come at 07:00 and go
                    ' at 15:30 is 510 minutes, or 8.5 hours; a booked total of 8 hours moves the
                    ' go time to 15:00, and the user is told.
                    Dim lngMinuten As Long = DateDiff(DateInterval.Minute, objLohnwert.ZeitKommt.Value, objLohnwert.ZeitGeht.Value)
                    If dblStunden <> lngMinuten / 60 Then
                        objLohnwert.ZeitGeht = DateAdd(DateInterval.Minute, dblStunden * 60, objLohnwert.ZeitKommt.Value)
                        MessageBox.Show("Durch die Veränderung der Stunden (Dauer) wurde das Ende der Arbeitszeit auf " & objLohnwert.ZeitGeht.Value.ToString("HH:mm") & " Uhr korrigiert.", "Neuberechnung der Arbeitszeit...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    End If
                End If

                Dim strLohnartenInfo As String = String.Empty
                ' The summary lists each wage type that has hours as its name followed by the
                ' hours with two decimals in brackets; a type with 1.5 hours adds "(1.50)".
                For Each objLohnart As DataObjectLohnart In wndStundenLohnart.StundenLohnartverbucht
                    If objLohnart.Stunden <> 0 Then
                        strLohnartenInfo = strLohnartenInfo & objLohnart.Bezeichnung & " (" & objLohnart.Stunden.ToString("0.00") & ") "
                    End If
                Next

                CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).LohnartenInfo = strLohnartenInfo
                CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenLohnartVerbucht = wndStundenLohnart.StundenLohnartverbucht
                CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenGesamt = GetStundenGesamt(wndStundenLohnart.StundenLohnartverbucht)
                CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung).StundenGesamt)
                radgrdLohnwerte.Rebind()
            End If

            wndStundenLohnart = Nothing

            ' Editing continues in the activity column whether or not the dialog was cancelled.
            Dim colNext As Telerik.Windows.Controls.GridViewColumn = radgrdcolTätigkeit
            Dim objSelected As DataObjectLohnwertErfassung = CType(radgrdLohnwerte.SelectedItem, DataObjectLohnwertErfassung)
            Dim cellInfo As New GridViewCellInfo(objSelected, colNext, radgrdLohnwerte)
            radgrdLohnwerte.CurrentCellInfo = cellInfo
            radgrdLohnwerte.BeginEdit()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
