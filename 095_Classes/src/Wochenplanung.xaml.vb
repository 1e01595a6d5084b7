' Shows a grid of project entries for the calendar week chosen in the date picker raddtpKW. Every
' reload (OK button, closing the picker, previous/next buttons, and the external
' Main.SetWochenplanDataData event) runs the same pair of steps. GetData rebuilds the row list
' _WochenplanList, from the database or from fixed demo rows. SetItemSource then binds that list
' to the grid and writes the dated column headers. Both steps read the week from
' raddtpKW.SelectedDate, so the picker must be set before either is called, while lblKW only
' displays the week text.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Widgets
Imports Common
Imports Common.VB.Dialogs
Imports Common.VB.Classes
''' <summary>
''' Die Klasse Wochenplanung liefert die Daten zu einem Projekt als Wochenplanung
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class Wochenplanung
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Rows of the grid, each holding one text per weekday property (Montag to Sonntag). A row does
    ''' not stand for one project: entries are stacked per day column, so one row can hold different
    ''' projects on different days. GetData or GetDataDemo replaces the whole list on every reload.
    ''' </summary>
    Private _WochenplanList As List(Of Classes.DataClasses.Wochenplan)

#Region "Eventhandler"

    ''' <summary>
    ''' Event_radbtnOK_Click()
    ''' Aktualisiert die Daten 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Event_radbtnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' GetData must come first, because SetItemSource only binds whatever list GetData left
            ' behind.
            GetData()
            SetItemSource()
        Catch ex As Exception
            ' Errors are shown and not rethrown, so a failed reload leaves the grid with the
            ' previous or a partly built list.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Event_raddtpKW_DropDownClosed():
    ''' Aktualisiert die Daten beim Schliessen des KalenderWidgets
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Event_raddtpKW_DropDownClosed(sender As Object, e As System.Windows.RoutedEventArgs) Handles raddtpKW.DropDownClosed
        Try
            ' SelectedDate is nullable; if the picker was closed without a date, .Value throws and
            ' the catch below shows the error without reloading.
            Dim ldatDate = CType(sender, RadDateTimePicker).SelectedDate
            lblKW.Content = DateTimeFunctions.GetKWJahr(ldatDate.Value)
            GetData()
            SetItemSource()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Event_lblKW_MouseLeftButtonDown():
    ''' Öffnet das Widget zur Kalenderwochenauswahl
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Event_lblKW_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles lblKW.MouseLeftButtonDown
        Try
            ' Opening the drop-down lets the week label act as the picker's trigger; the reload
            ' itself happens later in DropDownClosed.
            raddtpKW.IsDropDownOpen = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Event_radbtnSkipKWPrevNext_Click():
    ''' Navigation zur nächsten oder vorherigen Woche
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Event_radbtnSkipKWPrevNext_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim ldatNeu As DateTime
            ' Any sender other than radbtnKWPrevious is treated as the next button, so this
            ' handler moves forward by default.
            If sender Is radbtnKWPrevious Then
                ldatNeu = DateAdd(DateInterval.Day, -7, raddtpKW.SelectedDate.Value)
            Else
                ldatNeu = DateAdd(DateInterval.Day, 7, raddtpKW.SelectedDate.Value)
            End If
            ' The picker is updated because GetData and SetItemSource read the week from
            ' raddtpKW.SelectedDate, not from ldatNeu. Stepping by 7 days keeps the same weekday
            ' and lands in the adjacent calendar week.
            raddtpKW.SelectedDate = ldatNeu
            lblKW.Content = DateTimeFunctions.GetKWJahr(ldatNeu)
            GetData()
            SetItemSource()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "EventDriven"

    ''' <summary>
    ''' InitControls()
    ''' Initialisierung der Userklasse
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitControls()
        Try
            ' Only the starting week is set here; no data is loaded, so the grid is filled only by
            ' a later reload.
            raddtpKW.SelectedDate = DateTime.Today
            lblKW.Content = DateTimeFunctions.GetKWJahr(DateTime.Today)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Eventhandler für die Datenverwaltung
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Wochenplanung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Loaded can fire again when the control is re-attached to the visual tree. Removing
            ' the handler before adding it keeps a single subscription, so RefreshData runs once
            ' per raised event instead of once per load.
            RemoveHandler Main.SetWochenplanDataData, AddressOf RefreshData
            AddHandler Main.SetWochenplanDataData, AddressOf RefreshData
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' RefreshData aktualisiert die Daten
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    ''' <remarks></remarks>
    Private Sub RefreshData(sender As System.Object, e As System.EventArgs)

        Try
            ' sender and e are ignored; the reload always uses the week currently selected in the
            ' picker.
            GetData()
            SetItemSource()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Funktionen"
    ''' <summary>
    ''' GetData()
    ''' Liefert die Daten zu einer Kalenderwoche
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetData()
        Try

            ' A fresh list on every call gives SetItemSource a new reference to bind, so rows from
            ' the previous week never survive.
            _WochenplanList = New List(Of Classes.DataClasses.Wochenplan)
            ' In demo mode the database is not queried, and Exit Sub also skips the empty-week
            ' placeholder at the end.
            If Classes.AppSettings.DemoModus = True Then
                GetDataDemo()
                Exit Sub
            End If
            Dim ldatStart = DateTimeFunctions.GetDatumErsterTagWoche(raddtpKW.SelectedDate.Value)
            Dim lDictParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            lDictParams.Clear()
            Dim lstrBZPTableName As String
            Dim lstrPrjTableName = Application.DataAccess.GetFullTableName("Plan", "Projektdaten")
            lstrBZPTableName = Application.DataAccess.GetFullTableName("Plan", "BZP_Projekte")

            ' Daten aus der Tabelle BZP_PrjDaten auslesen
            Dim lstrWhere = String.Empty
            ' The clause refers to the alias TblPrjDaten that is passed to GetProjektdaten below.
            ' The inner join keeps only rows whose PrjNr also exists in BZP_Projekte.
            lstrWhere = " INNER JOIN " & lstrBZPTableName & " As strTblPrjPlanBZP"
            lstrWhere &= " ON TblPrjDaten.PrjNr = strTblPrjPlanBZP.PrjNr"
            lstrWhere &= " WHERE (Datum >= @ZeitraumStart AND Datum <= @ZeitraumEnde) AND (TblPrjDaten.PrjNr <> @StdPrjNr)"
            lDictParams.Add("ZeitraumStart", ldatStart)
            ' The range runs from the week start to five days later with both ends inclusive, so a
            ' start on day D covers D through D+5. These are the six days that get dated headers
            ' in SetItemSource.
            lDictParams.Add("ZeitraumEnde", (DateAdd(DateInterval.Day, 5, ldatStart)))
            ' Rows with project number 99999999 are left out of the plan.
            lDictParams.Add("StdPrjNr", "99999999")
            Dim pProjektdatenList = Classes.DataClasses.Plan_Projektdaten.GetProjektdaten(Application.DataAccess, lstrWhere, lDictParams, "TblPrjDaten", True)

            For Each lPPrjDaten In pProjektdatenList
                ' Cell text is PrjNr and Suchbegriff on separate lines, each indented by one space
                ' and ending in a line break. The same string is used for the duplicate check
                ' below, so both must stay built the same way.
                Dim wk = Space(1) & lPPrjDaten.PrjNr & vbNewLine & Space(1) & lPPrjDaten.Suchbegriff & vbNewLine
                Dim _WochenplanAtDay As DataClasses.Wochenplan = Nothing
                ' Weekday without a start-day argument returns 1 for Sunday through 7 for
                ' Saturday, matching the numeric values of the FirstDayOfWeek members, so the enum
                ' serves only as day numbers. This first pass looks for a row whose column for
                ' that day already holds the same text, so a project listed several times on one
                ' day is shown once.
                Select Case Weekday(lPPrjDaten.Datum)
                    Case FirstDayOfWeek.Monday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Montag = wk)
                    Case FirstDayOfWeek.Tuesday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Dienstag = wk)
                    Case FirstDayOfWeek.Wednesday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Mittwoch = wk)
                    Case FirstDayOfWeek.Thursday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Donnerstag = wk)
                    Case FirstDayOfWeek.Friday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Freitag = wk)
                    Case FirstDayOfWeek.Saturday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Samstag = wk)
                    Case FirstDayOfWeek.Sunday
                        _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Sonntag = wk)
                End Select

                ' Only for entries not yet in that day's column: the entry goes into the first row
                ' whose cell for that day is empty (VB's = treats Nothing and an empty string
                ' alike), or into a newly appended row. Example: Monday entries A and B plus a
                ' Tuesday entry C give row 0 = Mon A, Tue C and row 1 = Mon B, so each column
                ' fills top-down on its own.
                If IsNothing(_WochenplanAtDay) = True Then
                    Select Case Weekday(lPPrjDaten.Datum)
                        Case FirstDayOfWeek.Monday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Montag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Montag = wk
                            Else
                                _WochenplanAtDay.Montag = wk
                            End If
                        Case FirstDayOfWeek.Tuesday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Dienstag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Dienstag = wk
                            Else
                                _WochenplanAtDay.Dienstag = wk
                            End If
                        Case FirstDayOfWeek.Wednesday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Mittwoch = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Mittwoch = wk
                            Else
                                _WochenplanAtDay.Mittwoch = wk
                            End If
                        Case FirstDayOfWeek.Thursday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Donnerstag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Donnerstag = wk
                            Else
                                _WochenplanAtDay.Donnerstag = wk
                            End If
                        Case FirstDayOfWeek.Friday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Freitag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Freitag = wk
                            Else
                                _WochenplanAtDay.Freitag = wk
                            End If
                        Case FirstDayOfWeek.Saturday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Samstag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Samstag = wk
                            Else
                                _WochenplanAtDay.Samstag = wk
                            End If
                        Case FirstDayOfWeek.Sunday
                            _WochenplanAtDay = _WochenplanList.Find(Function(fc) fc.Sonntag = Nothing)
                            If IsNothing(_WochenplanAtDay) = True Then
                                _WochenplanList.Add(New DataClasses.Wochenplan)
                                _WochenplanList(_WochenplanList.Count - 1).Sonntag = wk
                            Else
                                _WochenplanAtDay.Sonntag = wk
                            End If
                    End Select
                End If


            Next

            ' With no entries, a single placeholder row puts the message into the Monday column so
            ' the grid is not blank.
            If _WochenplanList.Count = 0 Then
                _WochenplanList.Add(New DataClasses.Wochenplan With {.Montag = vbNewLine & " für diese Woche" & vbNewLine & " liegen keine Daten vor." & vbNewLine})
            End If

        Catch ex As Exception
            ' On error the list may be partly filled; callers still run SetItemSource afterwards
            ' and bind whatever is there.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' GetDataDemo() - Beispieldaten für den Demomodus
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetDataDemo()
        Try

            ' Fixed sample rows that do not depend on the selected week; the cell texts are placed
            ' directly, without the stacking and duplicate check of GetData.
            _WochenplanList = New List(Of DataClasses.Wochenplan)
            Dim lLstPrjDaten As New List(Of String)
            lLstPrjDaten.Add(" 1804001 " & vbNewLine & " Muster Nordstadt ")
            lLstPrjDaten.Add(" 1804002 " & vbNewLine & " Beispiel Südstadt")
            lLstPrjDaten.Add(" 1804003 " & vbNewLine & " Probe Weststadt ")
            lLstPrjDaten.Add(" 1804004 " & vbNewLine & " Demo GmbH Oststadt ")
            lLstPrjDaten.Add(" 1804005 " & vbNewLine & " Test Mittelstadt ")

            Classes.DummyData.GetRandom(0, 6)

            ' Each sample row puts one project into three day columns, so several projects share a
            ' day column across rows just as real data would.
            Dim lNew = New DataClasses.Wochenplan With {.Montag = lLstPrjDaten(0), .Dienstag = lLstPrjDaten(0), .Donnerstag = lLstPrjDaten(0)}
            _WochenplanList.Add(lNew)

            lNew = New DataClasses.Wochenplan With {.Dienstag = lLstPrjDaten(1), .Mittwoch = lLstPrjDaten(1), .Freitag = lLstPrjDaten(1)}
            _WochenplanList.Add(lNew)

            lNew = New DataClasses.Wochenplan With {.Mittwoch = lLstPrjDaten(2), .Donnerstag = lLstPrjDaten(2), .Samstag = lLstPrjDaten(2)}
            _WochenplanList.Add(lNew)

            lNew = New DataClasses.Wochenplan With {.Donnerstag = lLstPrjDaten(3), .Freitag = lLstPrjDaten(3), .Montag = lLstPrjDaten(3)}
            _WochenplanList.Add(lNew)

            lNew = New DataClasses.Wochenplan With {.Freitag = lLstPrjDaten(4), .Samstag = lLstPrjDaten(4), .Dienstag = lLstPrjDaten(4)}
            _WochenplanList.Add(lNew)


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' SetItemSource()
    ''' Setzt den ItemSource Property und aktualisiert das Datagrid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetItemSource(Optional ByVal pbolNoBinding As Boolean = False)
        Try
            With radgrdWochenplanung
                ' pbolNoBinding = True only detaches the grid from the list; the headers keep
                ' their last values.
                If pbolNoBinding = True Then
                    .ItemsSource = Nothing
                Else
                    ' Binding the new list instance is what makes the grid show reloaded rows,
                    ' because a List raises no change notifications itself.
                    .ItemsSource = _WochenplanList
                    ' Headers are built from the week start in the picker, advancing one day per
                    ' column: the start day and the next five days go to radgrdcolMontag through
                    ' radgrdcolSamstag. Each header is a weekday name line and a dd.MM.yy date
                    ' line, both indented by one space.
                    Dim lDateNaechsterTag = DateTimeFunctions.GetDatumErsterTagWoche(raddtpKW.SelectedDate.Value)
                    radgrdcolMontag.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                    lDateNaechsterTag = DateAdd(DateInterval.Day, 1, lDateNaechsterTag)
                    radgrdcolDienstag.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                    lDateNaechsterTag = DateAdd(DateInterval.Day, 1, lDateNaechsterTag)
                    radgrdcolMittwoch.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                    lDateNaechsterTag = DateAdd(DateInterval.Day, 1, lDateNaechsterTag)
                    radgrdcolDonnerstag.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                    lDateNaechsterTag = DateAdd(DateInterval.Day, 1, lDateNaechsterTag)
                    radgrdcolFreitag.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                    lDateNaechsterTag = DateAdd(DateInterval.Day, 1, lDateNaechsterTag)
                    radgrdcolSamstag.Header = Space(1) & DateTimeFunctions.GetWochentag(lDateNaechsterTag, False) & vbNewLine & Space(1) & lDateNaechsterTag.ToString("dd.MM.yy")
                End If

            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
