' Lets the user pick a target date and a set of projects for copying a day plan, and reports
' through Cancel whether the copy should go ahead. On load the target date is preset to the next
' weekday after AppSettings.SelectedDate that is not a holiday, and the project grid is filled.
' The grid holds ordinary projects first, then standard entries taken from the positions of the
' project numbered "99999999". OK validates the target date before closing. Cancel stays True
' unless those checks all pass.
Imports System.Windows
Imports CommonPlanBZP.Classes
Imports Common.VB

Public Class ProjektKopieren

#Region "   Declarations"
    ''' <summary>
    ''' Set once by the constructor. True takes AppSettings.Projekte as already loaded; False
    ''' reloads the projects with AppSettings.BauleiterNummer cleared for the duration of the call.
    ''' </summary>
    Private _FilterBauleiter As Boolean
#End Region

#Region "   Properties"
    ''' <summary>
    ''' The constructor sets this to True, and only a fully validated OK sets it to False, so
    ''' closing the window any other way reports a cancel.
    ''' </summary>
    Public Property Cancel As Boolean
#End Region

#Region "   Event Handler"
    Private Sub Event_ProjektKopieren_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "   Functions"
    Private Sub InitControls()
        Try
            Dim dtmDate As DateTime = AppSettings.SelectedDate

            ' Steps forward one day at a time until it reaches a day that is neither Saturday nor
            ' Sunday nor a holiday; from a Friday it skips Saturday and Sunday and stops on
            ' Monday, unless Monday is a holiday.
            Do
                dtmDate = DateAdd(DateInterval.Day, +1, dtmDate)
                ' With Sunday as the first day, Weekday returns 1 for Sunday and 7 for Saturday.
                Dim IsWorkday As Boolean = Weekday(dtmDate, FirstDayOfWeek.Sunday) <> 7 And Weekday(dtmDate, FirstDayOfWeek.Sunday) <> 1
                Dim strFeiertagName As String = ""

                If IsWorkday And Not PlanBZPData.IsFeiertag(dtmDate, strFeiertagName) Then
                    Exit Do
                End If

            Loop

            raddtpDatumZiel.SelectedDate = dtmDate
            ' The picker cannot go before the current planning date, while the preset value lies
            ' at least one day after it.
            raddtpDatumZiel.DisplayDateStart = AppSettings.SelectedDate

            GetProjekteItemsSource()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub GetProjekteItemsSource()
        Try
            If Not IsNothing(radgrdProjekte) Then
                Dim _liProjekte As New List(Of DataObjects.DataObjectProjektKopieren)

                Dim ProjektItemsSource As List(Of DataObjects.DataObjectProjekt)
                If _FilterBauleiter Then
                    ProjektItemsSource = AppSettings.Projekte
                Else
                    Dim _strBauleiterNummer As String = AppSettings.BauleiterNummer
                    ' Clearing the number makes GetDataProjekteTagesplanung run without it;
                    ' Finally puts the saved value back even when the call throws, so later code
                    ' sees the original setting.
                    AppSettings.BauleiterNummer = String.Empty
                    Try
                        ProjektItemsSource = PlanData.ProjektData.GetDataProjekteTagesplanung(Nothing, False, False)
                    Finally
                        AppSettings.BauleiterNummer = _strBauleiterNummer
                    End Try
                End If

                For Each Projekt As DataObjects.DataObjectProjekt In ProjektItemsSource

                    ' The "99999999" project and Arbeitsauftrag projects get no row of their own;
                    ' the former only supplies the standard entries added further down.
                    If Projekt.PrjNr <> "99999999" AndAlso Not Projekt.Arbeitsauftrag Then
                        Dim _intBezüge As Integer = PlanData.ProjektData.GetProjektBezüge(Projekt.PrjNr, Projekt.Reparatur)
                        Dim _strBezüge As String = String.Empty

                        If _intBezüge Then _strBezüge = _intBezüge.ToString & " Zuordnungen"

                        ' Ordinary projects start selected and are marked as non-standard with
                        ' StdPrjIndex 0.
                        _liProjekte.Add(New DataObjects.DataObjectProjektKopieren With {.PrjNr = Projekt.PrjNr,
                                        .Reparatur = Projekt.Reparatur,
                                        .Suchbegriff = Projekt.Suchbegriff,
                                        .IsSelected = True,
                                        .StdPrjIndex = 0,
                                        .StdPrj = False})

                    End If
                Next

                ' Sorting compares PrjNr as text, so "100" comes before "20".
                _liProjekte = _liProjekte.OrderBy(Function(p) p.PrjNr).ToList()

                ' If no "99999999" project is in the source, Find returns Nothing and no standard
                ' entries are added.
                Dim _PlanFahrenItem As DataObjects.DataObjectProjekt = ProjektItemsSource.Find(Function(fc) fc.PrjNr = "99999999")
                If Not IsNothing(_PlanFahrenItem) Then
                    For Each StdPrj As DataObjects.DataObjectProjektPosition In _PlanFahrenItem.ItemsSource
                        ' A standard entry is skipped when any row already in the list, ordinary
                        ' or standard, has the same Suchbegriff, so each name appears once.
                        ' Standard entries come after the sort, so they stay at the end in
                        ' position order and start unselected.
                        If IsNothing(_liProjekte.Find(Function(fc) fc.Suchbegriff = StdPrj.StdPrjBezeichnung)) Then
                            _liProjekte.Add(New DataObjects.DataObjectProjektKopieren With {.PrjNr = String.Empty,
                                            .Suchbegriff = StdPrj.StdPrjBezeichnung,
                                            .Reparatur = False,
                                            .IsSelected = False,
                                            .StdPrjIndex = StdPrj.StdPrjIndex,
                                            .StdPrj = True})
                        End If
                    Next
                End If

                radgrdProjekte.ItemsSource = _liProjekte

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then


                ' Copying onto the day currently being planned is refused; every failed check
                ' focuses the picker and returns without closing, leaving Cancel as it was.
                If raddtpDatumZiel.SelectedDate = AppSettings.SelectedDate Then
                    MessageBox.Show("Zieldatum ist identisch mit der akt. Tagesplanung.", "prüfe Zieldatum...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    raddtpDatumZiel.Focus()
                    Return
                End If

                If Not raddtpDatumZiel.SelectedDate.HasValue Then
                    MessageBox.Show("Kein Zieldatum ausgewählt.", "prüfe Zieldatum...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    raddtpDatumZiel.Focus()
                    Return
                End If

                If raddtpDatumZiel.SelectedDate.HasValue Then
                    ' A weekend target is allowed only after the user answers Yes; any other
                    ' answer keeps the dialog open.
                    If Weekday(raddtpDatumZiel.SelectedDate, FirstDayOfWeek.Sunday) = 7 Or Weekday(raddtpDatumZiel.SelectedDate, FirstDayOfWeek.Sunday) = 1 Then
                        If MessageBox.Show("Das Zieldatum liegt an einem Wochenende." & vbCrLf & "Kopieren fortsetzen?", "prüfe Zieldatum...", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        Else
                            raddtpDatumZiel.Focus()
                            Return
                        End If
                    End If
                End If

                Dim strFeiertagName As String = String.Empty
                ' The holiday check runs only when the setting forbids work on holidays;
                ' IsFeiertag fills strFeiertagName for the message.
                If Not My.Settings.ArbeitFeiertagZulassen Then
                    If PlanBZPData.IsFeiertag(raddtpDatumZiel.SelectedDate, strFeiertagName) Then
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Bei dem ausgewählten Tag handelt es sich um einen Feiertag (" & strFeiertagName & ")." & vbCrLf & "Die Bearbeitung an Feiertagen ist lt. Einstellung in der Konfiguration nicht erlaubt. Sie können dies bei Bedarf in der Konfiguration im Menüpunkt [Tagesplanung] ändern.", "Arbeiten an Feiertagen...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
                        raddtpDatumZiel.Focus()
                        Return
                    End If

                End If
                ' Reached only after the date passes every check above.
                Cancel = False

            ElseIf sender Is radbtnAbbrechen Then
                Cancel = True

            End If

            ' Both buttons close the window; only the early returns in the OK branch keep it open.
            Me.Close()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "   Constructors"
    Sub New(ByVal pbolFilterBauleiter As Boolean)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Cancel = True
        _FilterBauleiter = pbolFilterBauleiter
    End Sub

#End Region

    Private Sub chkStundenKopieren_Checked(sender As Object, e As RoutedEventArgs) Handles chkStundenKopieren.Checked

    End Sub
End Class
