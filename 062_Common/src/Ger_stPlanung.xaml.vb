' A window lists construction phases (Bauphase) whose scaffolding deadline ends soon and lets the
' user push that deadline out. Once the content has rendered, the list comes from
' ProjektData.CheckGerüstPlanung for DefaultStichtag and is bound to the grid. Each row offers two
' ways to extend: a button that adds the company's configured number of working days, and a date
' picker for a free date. Both paths ask for confirmation, update the matching Bauphase in
' AppSettings.ProjektÜbersichtBauphasen, call ProjektData.InsertResourcen for the added days and
' set Refresh to True. _datGerüstStichtagBefore carries the old deadline from the picker's
' DropDownOpened handler to its DropDownClosed handler, so these must run in that order.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Timers
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.TreeView
Imports Telerik.Windows.Formats.Fixed
Imports Telerik.Windows.Persistence.Core
Imports Telerik.Windows.Persistence.Services
Imports Telerik.Windows.Persistence.Framework
Imports Telerik.Windows.Documents
Imports Telerik.Windows.Documents.Core.Model
Imports Telerik.Windows
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.ScheduleView.Views
Imports System.Windows.Threading
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports BZPData
Imports CommonPlanBZP.DataObjects
Imports AutoCompleteTextBox
Imports Common.VB.Dialogs

Public Class GerüstPlanung

    ''' <summary>
    ''' Previous deadline of the row being changed, set by the extend button or by DropDownOpened.
    ''' The day after it is where the resource range passed to InsertResourcen begins.
    ''' </summary>
    Private _datGerüstStichtagBefore As Date
    ''' <summary>
    ''' Reference date passed to CheckGerüstPlanung. The constructor sets it to today when no date
    ''' is given, so GetBauphasen can read .Value without a null check.
    ''' </summary>
    Private _DefaultStichtag As Nullable(Of Date)
    Public Property DefaultStichtag() As Nullable(Of Date)
        Get
            Return _DefaultStichtag
        End Get
        Set(value As Nullable(Of Date))
            _DefaultStichtag = value
        End Set
    End Property

    Private _Refresh As Boolean
    ''' <summary>
    ''' Becomes True only after a confirmed extension that found the phase in
    ''' AppSettings.ProjektÜbersichtBauphasen and inserted resources. It is public so it can be read
    ''' once the window is done.
    ''' </summary>
    Public Property Refresh As Boolean
        Get
            Return _Refresh
        End Get
        Set(value As Boolean)
            _Refresh = value
        End Set
    End Property

    Sub GetBauphasen()
        Try
            Dim strErr As String = String.Empty
            ' CheckGerüstPlanung reports failure through strErr. A non-empty message is shown and
            ' the method exits, leaving the grid as it was.
            Dim lstBauphasen As List(Of Bauphase) = ProjektData.CheckGerüstPlanung(DefaultStichtag.Value, strErr)

            If Not String.IsNullOrEmpty(strErr) Then
                CdMsgBox.ShowMsg(strErr, "Fehler beim Einlesen der Bauphasen...", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Sub
            End If

            ' Close does not leave the method, so the empty list is still bound below.
            If lstBauphasen.Count = 0 Then
                CdMsgBox.ShowMsg($"Es liegen keine Bauphasen mit Gerüstplanung vor die innerhalb der nächsten {EinstellungenFirma.GerüstStichtagPrüfung.ToString} (Arbeits-)Tage enden.", "prüfe Bauphasen...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Me.Close()
            End If

            ' The grid's source stays the List(Of Bauphase) itself. Both change handlers cast
            ' ItemsSource back to that list and look up rows by BZPGUID.
            Me.radgrdGerüstPlanung.ItemsSource = lstBauphasen

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Sub InitControls()
        Try

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New(Optional pDatDefaultStichtag As Nullable(Of Date) = Nothing)
        ' This call is required by the designer.
        Me.InitializeComponent()

        If IsNothing(pDatDefaultStichtag) Then
            DefaultStichtag = Date.Today
        Else
            DefaultStichtag = pDatDefaultStichtag
        End If

        Refresh = False
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Loading runs after rendering, so the window is already visible with a wait cursor while the
    ''' phases are fetched.
    ''' </summary>
    Private Sub Event_GerüstPlanung_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = System.Windows.Input.Cursors.Wait

            InitControls()
            GetBauphasen()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_radbtnGerüstVerlängernDefault_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadButton Then
                ' Each row's button carries that row's BZPGUID in Tag, which identifies the
                ' Bauphase in the grid list.
                Dim strBauphasenGuid As String = sender.Tag
                Dim datNewGerüstStichtag As Date

                Dim úrsprünglicheBauphase As Bauphase = CType(radgrdGerüstPlanung.ItemsSource, List(Of Bauphase)).Find(Function(f) f.BZPGUID = strBauphasenGuid)

                _datGerüstStichtagBefore = úrsprünglicheBauphase.GerüstStichtag.Value
                datNewGerüstStichtag = _datGerüstStichtagBefore

                Dim i As Integer = 0

                ' Counts GerüstVerlängern working days. Each pass adds one day, then moves past
                ' weekends and holidays. Example: old deadline Friday, setting 2, no holidays. The
                ' first pass lands on Saturday and skips to Monday, the second reaches Tuesday, so
                ' the new deadline is Tuesday.
                While i < EinstellungenFirma.GerüstVerlängern
                    datNewGerüstStichtag = DateAdd(DateInterval.Day, 1, datNewGerüstStichtag)
                    i += 1

                    ' With Sunday as the first day, 7 is Saturday and 1 is Sunday. Saturdays,
                    ' Sundays and holidays are skipped until a working day is reached.
                    While Weekday(datNewGerüstStichtag, FirstDayOfWeek.Sunday) = vbSaturday OrElse Weekday(datNewGerüstStichtag, FirstDayOfWeek.Sunday) = vbSunday OrElse PlanBZPData.IsFeiertag(datNewGerüstStichtag)
                        datNewGerüstStichtag = DateAdd(DateInterval.Day, 1, datNewGerüstStichtag)
                    End While
                End While
                ' Nothing changes unless the user answers Yes.
                If MessageBox.Show("Bauphase: " & úrsprünglicheBauphase.URL & " bis: " & datNewGerüstStichtag.ToString("dd.MM.yyyy") & " verlängern?", "Projekt: " & úrsprünglicheBauphase.PrjNr & " (" & úrsprünglicheBauphase.URL & ")", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    úrsprünglicheBauphase.GerüstStichtag = datNewGerüstStichtag
                    Dim TmpBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) f.BZPGUID = úrsprünglicheBauphase.BZPGUID)
                    If Not IsNothing(TmpBauphase) Then
                        TmpBauphase.GerüstStichtag = datNewGerüstStichtag
                        ' Resources are inserted from the day after the old deadline through the
                        ' new one. For Friday to Tuesday that is Saturday through Tuesday.
                        ProjektData.InsertResourcen(TmpBauphase, DateAdd(DateInterval.Day, 1, _datGerüstStichtagBefore), datNewGerüstStichtag, "")
                        Refresh = True
                    End If
                    ' Rebind makes the grid show the changed GerüstStichtag of the row.
                    radgrdGerüstPlanung.Rebind()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radbtnGerüstVerlängernDefault_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadButton Then
                Dim btn As RadButton = CType(sender, RadButton)

                ' The caption shows the configured count, for example 5 gives "5 Tage...".
                btn.Content = EinstellungenFirma.GerüstVerlängern.ToString & " Tage..."
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_radbtnSchliessen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSchliessen.Click
        Me.Close()
    End Sub

    Private Sub Event_radbtnStart_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Reloads the phases for DefaultStichtag and rebinds the grid.
            GetBauphasen()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_raddtpGerüstStichtag_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Try
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_raddtpGerüstStichtag_DropDownClosed(sender As Object, e As RoutedEventArgs)
        Try
            ' The picked date is compared with the value stored when the drop-down opened. Picking
            ' the same date does nothing.
            Dim datNewGerüstStichtag As Date = CType(sender, RadDatePicker).SelectedDate.Value
            If datNewGerüstStichtag <> _datGerüstStichtagBefore Then
                ' The picker's Tag holds the row's BZPGUID, the same way as the extend button.
                Dim strBauphasenGuid As String = CStr(CType(sender, RadDatePicker).Tag)

                Dim úrsprünglicheBauphase As Bauphase = CType(radgrdGerüstPlanung.ItemsSource, List(Of Bauphase)).Find(Function(f) f.BZPGUID = strBauphasenGuid)
                If Not IsNothing(úrsprünglicheBauphase) Then

                    If MessageBox.Show("Bauphase: " & úrsprünglicheBauphase.URL & " bis: " & datNewGerüstStichtag.ToString("dd.MM.yyyy") & " verlängern?", "Projekt: " & úrsprünglicheBauphase.PrjNr & " (" & úrsprünglicheBauphase.URL & ")", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        Dim TmpBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) f.BZPGUID = úrsprünglicheBauphase.BZPGUID)

                        If Not IsNothing(TmpBauphase) Then
                            ' The shared Bauphase receives the grid row's GerüstStichtag, while
                            ' the resource range below ends at the picked date.
                            TmpBauphase.GerüstStichtag = úrsprünglicheBauphase.GerüstStichtag
                            ' As with the button, the range starts the day after the deadline
                            ' stored when the drop-down opened.
                            ProjektData.InsertResourcen(TmpBauphase, DateAdd(DateInterval.Day, 1, _datGerüstStichtagBefore), datNewGerüstStichtag, "")
                            Refresh = True
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the current deadline for DropDownClosed and limits the calendar to that date through
    ''' 31 days later. For example, 10.03 allows 10.03 to 10.04, so no earlier date can be chosen.
    ''' </summary>
    Private Sub Event_raddtpGerüstStichtag_DropDownOpened(sender As Object, e As RoutedEventArgs)
        Try
            Dim raddtp As RadDatePicker = CType(sender, RadDatePicker)
            Dim datGerüstStichtag As Date = raddtp.SelectedDate.Value

            _datGerüstStichtagBefore = datGerüstStichtag

            raddtp.DisplayDateStart = datGerüstStichtag
            raddtp.DisplayDateEnd = DateAdd(DateInterval.Day, 31, datGerüstStichtag)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
