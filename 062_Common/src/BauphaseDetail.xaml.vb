' A modal WPF dialog that edits one construction phase (Bauphase) held in the shared list
' AppSettings.ProjektÜbersichtBauphasen. Setting URL looks up the phase and fills the controls
' through SetDetailBauphase. The OK handler validates the input, writes the control values back
' into that phase, keeps effort, duration and worker count consistent, and closes the window. The
' caller then reads HasChanges and MitarbeiterZuordnungNeu. URL must be set before InsertNew is
' set to False, because that setter reads the loaded phase.
Imports System.Windows
Imports System.Windows.Controls
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.PresetClasses
Imports Common.VB.Dialogs
Imports Common.VB.Data
Imports System.Windows.Threading
Imports CommonPlanBZP.DataObjects

Partial Public Class BauphaseDetail
    Inherits Window
    ''' <summary>
    ''' Phase being edited, assigned only by the URL setter; the OK handler reads and updates it,
    ''' and the predecessor, Gerüst and Saturday logic all depend on it.
    ''' </summary>
    Private _BauPhase As Bauphase
    ''' <summary>
    ''' Result flag that is set to False whenever the dialog closes through OK or Cancel; nothing in
    ''' this class sets it to True.
    ''' </summary>
    Public _CalcStart As Boolean
    Public Property CalcStart As Boolean
        Get
            Return _CalcStart
        End Get
        Set(ByVal value As Boolean)
            _CalcStart = value
        End Set
    End Property
    ''' <summary>
    ''' True only after OK has written the control values into the phase. It is False after Cancel
    ''' and after BauphaseChanged rejects the timing of a new phase.
    ''' </summary>
    Private _HasChanges As Boolean
    Public Property HasChanges As Boolean
        Get
            Return _HasChanges
        End Get
        Set(ByVal value As Boolean)
            _HasChanges = value
        End Set
    End Property
    Public _InsertNew As Boolean
    ''' <summary>
    ''' Seeds the Saturday-work checkbox: a new phase takes the company default, and an existing one
    ''' takes its own flag. SetDetailBauphase also sets this checkbox, so whichever runs last wins.
    ''' </summary>
    Public Property InsertNew As Boolean
        Get
            Return _InsertNew
        End Get
        Set(ByVal value As Boolean)
            _InsertNew = value

            If _InsertNew = True Then
                chkSamstagArbeit.IsChecked = AppSettings.EinstellungenFirma.SamstagArbeit
            Else
                chkSamstagArbeit.IsChecked = _BauPhase.SamstagArbeit
            End If
        End Set
    End Property
    Public _URL As String
    ''' <summary>
    ''' Key of the phase to edit. If no phase in the shared list has this URL, nothing is loaded and
    ''' the controls keep their previous values.
    ''' </summary>
    Public Property URL As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
            Dim myBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) fc.URL = _URL)
            If Not IsNothing(myBauphase) Then
                _BauPhase = myBauphase
                SetDetailBauphase()
            End If
        End Set
    End Property
    Public _MitarbeiterZuordnungNeu As Boolean
    ''' <summary>
    ''' Output flag that is reset on each accepted OK. It becomes True when the worker count
    ''' changes, when a new phase is created under the Standard planning view, when a recalculation
    ''' alters the count, or when both duration and count changed.
    ''' </summary>
    Public Property MitarbeiterZuordnungNeu As Boolean
        Get
            Return _MitarbeiterZuordnungNeu
        End Get
        Set(value As Boolean)
            _MitarbeiterZuordnungNeu = value
        End Set
    End Property

    Private Function CheckKreisbezug(ByVal pintBauphase As Integer, ByVal pintVorgängerBauphase As Integer) As Boolean
        Try
            CheckKreisbezug = False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function
    ''' <summary>
    ''' Handles both buttons. For OK it returns early on a duplicate name so the dialog stays open;
    ''' otherwise it writes all values and closes. Cancel writes nothing and closes.
    ''' </summary>
    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            Dim cnt As Integer = 0
            If sender Is radbtnOK Then
                ' Repair phases skip this check. For other phases, a name that another phase in
                ' the same project already uses blocks saving, for example a second "Dach". The
                ' current phase is excluded by its URL.
                If _BauPhase.Reparatur = False Then
                    ' I M M E R testen!!!
                    ' Prüfen der Bezeichnung, da kein Duplikat bei allen Phasen eines Projekts erlaubt!
                    For Each myBauphase In AppSettings.ProjektÜbersichtBauphasen
                        If myBauphase.Bezeichnung = txtBezeichnung.Text And myBauphase.URL <> _URL _
                        And myBauphase.PrjNr = _BauPhase.PrjNr Then
                            MessageBox.Show("Der Bezeichnungstext einer Bauphase muss eindeutig sein!",
                                            "ungültiger Bezeichnungstext '" & txtBezeichnung.Text & "'",
                                            MessageBoxButton.OK,
                                            MessageBoxImage.Information)
                            Return
                        End If
                    Next
                End If


                ' Prunes the semicolon-separated worker list against the stored start date, not
                ' the picker. It keeps workers whose leaving date is on or after the start and
                ' drops unknown numbers. Example: "12;7;30" where 7 left before the start and 30
                ' is not in AppSettings.Mitarbeiter gives "12" with a count of 1.
                If Not String.IsNullOrEmpty(_BauPhase.MitarbeiterNachkalk) Then
                    Dim strNewMitarbeiter As String = String.Empty
                    Dim cntMitarbeiter As Integer = 0
                    Dim proppBeginn As Date = _BauPhase.Beginn.Date
                    For Each strMitarb In _BauPhase.MitarbeiterNachkalk.Split(";")
                        Dim strMitarbeiterNummer = strMitarb
                        Dim myMitarbeiter = AppSettings.Mitarbeiter.Find(Function(f) f.Nummer = strMitarbeiterNummer)
                        If Not IsNothing(myMitarbeiter) Then
                            Select Case proppBeginn > myMitarbeiter.DatumAustritt
                                Case True

                                Case Else
                                    strNewMitarbeiter &= strMitarbeiterNummer & ";"
                                    cntMitarbeiter += 1
                            End Select
                        End If
                    Next
                    If strNewMitarbeiter.EndsWith(";") Then
                        strNewMitarbeiter = strNewMitarbeiter.Substring(0, strNewMitarbeiter.Length - 1)
                    End If
                    ' The pruned list and count are stored only when the kept count differs from
                    ' the stored MitarbeiterAnzahl.
                    If Not cntMitarbeiter = _BauPhase.MitarbeiterAnzahl Then
                        _BauPhase.MitarbeiterAnzahl = cntMitarbeiter
                        _BauPhase.MitarbeiterNachkalk = strNewMitarbeiter
                    End If

                End If


                Dim myBauVergleich As Bauphase = _BauPhase

                Dim isChanged As Boolean = False
                ' Only a change of duration counts here; a change of worker count is detected
                ' separately at the spinner comparison below.
                If myBauVergleich.Dauer <> radnumDauer.Value Then isChanged = True


                ' Only a new phase with a changed duration is checked by BauphaseChanged. The end
                ' date is computed with the phase's stored SamstagArbeit flag. A False result
                ' skips every write below, but the dialog still closes.
                Dim HaveChanges As Boolean = True
                If _InsertNew = True Then
                    If isChanged = True Then
                        ' With a predecessor selected the picker is empty, so the stored start is
                        ' used instead.
                        Dim checkBeginn As Date = CDate(If(raddtpBeginn.SelectedDate, _BauPhase.Beginn))
                        If Not BZPData.ProjektData.BauphaseChanged(_BauPhase,
                                                                   checkBeginn,
                                                                   DateTimeFunctions.DateBauphaseEnde(checkBeginn, radnumDauer.Value, _BauPhase.SamstagArbeit)) Then
                            HaveChanges = False
                            _HasChanges = False
                        End If
                    End If
                End If
                If HaveChanges = True Then

                    ' The scaffold reference date is kept only while the Gerüst box is checked;
                    ' otherwise it is cleared.
                    myBauVergleich.Gerüst = chkGerüst.IsChecked
                    If myBauVergleich.Gerüst = True Then
                        myBauVergleich.GerüstStichtag = raddtpGerüstStichtag.SelectedDate
                    Else
                        myBauVergleich.GerüstStichtag = Nothing
                    End If

                    MitarbeiterZuordnungNeu = False
                    If _InsertNew = True Then
                        If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                            MitarbeiterZuordnungNeu = True
                        End If
                    End If
                    Dim Mitarbeiter_Changed As Boolean = False
                    myBauVergleich.Dauer = radnumDauer.Value
                    If myBauVergleich.MitarbeiterAnzahl <> radnumMitarbeiterAnzahl.Value Then
                        Mitarbeiter_Changed = True
                        MitarbeiterZuordnungNeu = True
                    End If
                    myBauVergleich.MitarbeiterAnzahl = radnumMitarbeiterAnzahl.Value
                    myBauVergleich.Bezeichnung = txtBezeichnung.Text
                    ' Index 0 is the "kein Vorgänger" entry that SetDetailBauphase always adds
                    ' first. Choosing it clears both the predecessor and the lag.
                    If radcboVorgänger.SelectedIndex = 0 Then
                        myBauVergleich.VorgängerBauphase = 0
                        myBauVergleich.Verzug = 0
                    Else
                        Dim VorgängerBauphase As Integer = 0
                        ' The predecessor is resolved by matching the combo text to a phase name
                        ' in the same project, and the first match wins. A phase without its own
                        ' PA_Index inherits the predecessor's. If no name matches, the stored
                        ' predecessor number stays unchanged.
                        For Each myBauphase In AppSettings.ProjektÜbersichtBauphasen
                            If myBauphase.PrjNr = _BauPhase.PrjNr And myBauphase.Bezeichnung = radcboVorgänger.Text Then
                                VorgängerBauphase = myBauphase.Bauphase
                                myBauVergleich.VorgängerBauphase = VorgängerBauphase
                                If myBauVergleich.PA_Index = 0 And myBauphase.PA_Index > 0 Then
                                    myBauVergleich.PA_Index = myBauphase.PA_Index
                                End If
                                VorgängerBauphase += 1
                                Exit For
                            End If
                        Next
                        myBauVergleich.Verzug = radnumZeitabstand.Value
                    End If

                    ' The start is updated only when the picker holds a date. With a predecessor
                    ' selected, SetStatusVorgänger clears the picker, so the stored start is kept.
                    If Not IsNothing(raddtpBeginn.SelectedDate) Then
                        Dim intCheckDay As Integer = 0
                        ' The weekday is counted with Sunday as the first day. A Saturday without
                        ' Saturday work gets an offset of 2 and a Sunday gets 1, so both land on
                        ' Monday. A Saturday with Saturday work keeps an offset of 0 and no
                        ' question is asked.
                        If Weekday(raddtpBeginn.SelectedDate, FirstDayOfWeek.Sunday) = vbSaturday Then
                            If chkSamstagArbeit.IsChecked = True Then
                            Else
                                intCheckDay = 2
                            End If
                        ElseIf Weekday(raddtpBeginn.SelectedDate, FirstDayOfWeek.Sunday) = vbSunday Then
                            intCheckDay = 1
                        End If
                        ' The picker date is stored first, so answering No keeps the weekend date
                        ' and the shift is relative to the picked day.
                        myBauVergleich.Beginn = raddtpBeginn.SelectedDate
                        If intCheckDay > 0 Then
                            If MessageBox.Show("Projektbeginn fällt auf ein Wochenende." & vbNewLine &
                                                   "Soll der Projektbeginn auf den Montag der Folgewoche verlegt werden?",
                                                   "Projektbeginn am Wochende?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                myBauVergleich.Beginn = DateAdd(DateInterval.Day, intCheckDay, raddtpBeginn.SelectedDate.Value)
                            End If
                        End If

                        ' Check Feiertag Beginn
                        Dim Info As String = ""
                        ' The holiday check runs after any weekend shift, so a moved start that
                        ' lands on a holiday Monday is questioned again.
                        If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(myBauVergleich.Beginn, Info) = True Then
                            If MessageBox.Show("Projektbeginn fällt auf einen Feiertag (" & Info & ")." & vbNewLine &
                                               "Soll der Projektbeginn auf den Arbeitstag nach dem Feiertag verlegt werden?",
                                               "Projektbeginn am Feiertag?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                myBauVergleich.Beginn = BZPData.ProjektData.GetArbeitsTagNachFeiertag(myBauVergleich.Beginn)
                            End If
                        End If
                    End If


                    cnt = 0

                    ' Branches on what changed. Duration only may recompute the worker count,
                    ' count only may recompute the duration, and both changed just recomputes
                    ' effort. If neither changed, Aufwand is left as it was.
                    If isChanged = True And Mitarbeiter_Changed = False Then
                        Dim neuMitarbeiterAnzahl As Double

                        Dim chkNeuMitarbeiterAnzahl As Boolean = False
                        ' The recalculation is offered only for existing, non-scaffold phases in
                        ' the Standard planning view, and the default answer is No.
                        If _InsertNew = False Then
                            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                                If _BauPhase.Gerüst = False Then
                                    If MessageBox.Show("Sie haben die Dauer verändert." & vbNewLine &
                                                       "Soll die Anzahl der Mitarbeiter neu berechnet werden?",
                                                       "Mitarbeiteranzahl neu berechnen?", MessageBoxButton.YesNo, MessageBoxImage.Question,
                                                       MessageBoxResult.No) = MessageBoxResult.Yes Then
                                        chkNeuMitarbeiterAnzahl = True
                                    End If
                                End If
                            End If
                        End If
                        If chkNeuMitarbeiterAnzahl = True Then
                            ' The worker count is the effort divided by the duration, rounded up.
                            ' Example: effort 20 over 6 days gives 3.33, so the count becomes 4.
                            ' Dauer has a minimum of 1 (InitControls), which keeps the divisor
                            ' positive.
                            neuMitarbeiterAnzahl = myBauVergleich.Aufwand / radnumDauer.Value
                            ' Mod 1 is greater than zero only when there is a fractional part, so
                            ' whole results are not rounded up.
                            If neuMitarbeiterAnzahl Mod 1 > 0 Then
                                neuMitarbeiterAnzahl = Int(neuMitarbeiterAnzahl) + 1
                            End If
                            If myBauVergleich.MitarbeiterAnzahl <> neuMitarbeiterAnzahl Then
                                Dim infoNeueMitarbeiterAnzahl As String _
                                    = "Die Anzahl wurde von: " & myBauVergleich.MitarbeiterAnzahl.ToString &
                                    " Mitarbeiter auf: " & neuMitarbeiterAnzahl.ToString & " Mitarbeiter korrigiert."
                                MessageBox.Show(infoNeueMitarbeiterAnzahl,
                                                "Neuberechnung der Mitarbeiteranzahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                                MitarbeiterZuordnungNeu = True
                            End If
                            myBauVergleich.MitarbeiterAnzahl = neuMitarbeiterAnzahl
                        End If
                        ' Effort is always recomputed as workers times duration in this branch,
                        ' even without recalculation. Example: 3 workers and a duration changed
                        ' from 5 to 8 with the answer No gives an effort of 24.
                        myBauVergleich.Aufwand = myBauVergleich.MitarbeiterAnzahl * myBauVergleich.Dauer
                    ElseIf isChanged = False And Mitarbeiter_Changed = True Then
                        ' Offered only for existing phases, with no check of the view or Gerüst
                        ' flag.
                        Dim chkNeueDauer As Boolean = False
                        If _InsertNew = False Then
                            If MessageBox.Show("Sie haben die Anzahl Mitarbeiter verändert." & vbNewLine &
                                               "Soll die Dauer der Bauphase neu berechnet werden?",
                                               "Dauer neu berechnen?", MessageBoxButton.YesNo, MessageBoxImage.Question,
                                               MessageBoxResult.No) = MessageBoxResult.Yes Then
                                chkNeueDauer = True
                            End If
                        End If
                        If chkNeueDauer = True Then
                            ' The duration is the effort divided by the new worker count, rounded
                            ' up. Example: effort 24 with 5 workers gives 4.8, so the duration
                            ' becomes 5 and the effort becomes 25.
                            Dim NeueDauer As Double = myBauVergleich.Aufwand / radnumMitarbeiterAnzahl.Value
                            If NeueDauer Mod 1 > 0 Then
                                NeueDauer = Int(NeueDauer) + 1
                            End If
                            If myBauVergleich.Dauer <> NeueDauer Then
                                Dim infoNeueDauer As String _
                                    = "Die Dauer wurde von: " & myBauVergleich.Dauer.ToString &
                                    " Tage auf: " & NeueDauer.ToString & " Tage korrigiert."
                                MessageBox.Show(infoNeueDauer,
                                                "Neuberechnung der Dauer...", MessageBoxButton.OK, MessageBoxImage.Information)
                            End If
                            myBauVergleich.Dauer = NeueDauer
                        End If
                        myBauVergleich.Aufwand = myBauVergleich.MitarbeiterAnzahl * myBauVergleich.Dauer
                    ElseIf isChanged = True And Mitarbeiter_Changed = True Then
                        myBauVergleich.Aufwand = myBauVergleich.MitarbeiterAnzahl * myBauVergleich.Dauer
                        MitarbeiterZuordnungNeu = True
                    End If

                    myBauVergleich.Bemerkung = txtBemerkung.Text
                    myBauVergleich.SamstagArbeit = chkSamstagArbeit.IsChecked
                    myBauVergleich.Fremdleistung = chkFremdleistung.IsChecked

                    ' A phase still without PA_Index takes it from the first phase with a positive
                    ' index in the same project and of the same repair kind.
                    If myBauVergleich.PA_Index = 0 Then
                        Dim myBauphasen = AppSettings.ProjektÜbersichtBauphasen.FindAll(Function(fc) fc.PrjNr = myBauVergleich.PrjNr And fc.Reparatur = myBauVergleich.Reparatur And fc.PA_Index > 0)
                        If Not IsNothing(myBauphasen) Then
                            If myBauphasen.Count > 0 Then
                                myBauVergleich.PA_Index = myBauphasen(0).PA_Index
                            End If
                        End If
                    End If

                    ' !!! Änderungen in lokalen Bauphasenlisten !!!
                    _HasChanges = True

                End If
            Else
                ' Abbruch/ keine Änderungen!
                _HasChanges = False
            End If

            ' Runs for Cancel, for an accepted OK and for a new phase rejected by BauphaseChanged.
            ' Only the duplicate-name return skips closing.
            _CalcStart = False
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_chkFremdleistung_Checked(sender As Object, e As RoutedEventArgs) Handles chkFremdleistung.Checked, chkFremdleistung.Unchecked
        Try
            Dim myCheckbox As CheckBox = CType(sender, CheckBox)
            If myCheckbox.IsChecked = True Then
            Else
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Selecting an entry in code, as SetDetailBauphase and the Gerüst click do, also reaches this
    ''' handler and switches the start-date picker.
    ''' </summary>
    Private Sub Event_radcboVorgänger_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboVorgänger.SelectionChanged
        Try
            SetStatusVorgänger()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the computed end date when a start is picked, using the current duration and Saturday
    ''' checkbox.
    ''' </summary>
    Private Sub Event_raddtpBeginn_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles raddtpBeginn.SelectionChanged
        Try
            If Not IsNothing(raddtpBeginn.SelectedDate) Then
                txbEnde.Text = DateTimeFunctions.DateBauphaseEnde(CDate(raddtpBeginn.SelectedDate), radnumDauer.Value, chkSamstagArbeit.IsChecked)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Limits the duration to 1–365 days, which keeps the divisions in the OK handler away from
    ''' zero.
    ''' </summary>
    Public Sub InitControls()
        Try
            With radnumDauer
                .Minimum = 1
                .Maximum = 365
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Controls are initialised here, before the caller sets URL and SetDetailBauphase fills them.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponent()
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the loaded phase into the controls, builds the window title and rebuilds the
    ''' predecessor list; it is called from the URL setter.
    ''' </summary>
    Private Sub SetDetailBauphase()
        Try
            Dim strProjektsuchbegriff As String = AppSettings.GetSuchbegriffFromProjektAuswahl(_BauPhase.PrjNr, _BauPhase.Reparatur)
            ' Repair phases are titled by order number and others by project, with the project
            ' search term appended in parentheses when one exists.
            Dim strTitel As String = IIf(_BauPhase.Reparatur, "Auftragsnummer: ", "Projekt: ")
            strTitel &= _BauPhase.PrjNr
            If Not String.IsNullOrEmpty(strProjektsuchbegriff) Then strTitel &= " (" & strProjektsuchbegriff & ")"
            Title = strTitel
            txbBauphase.Text = _BauPhase.Bauphase
            chkGerüst.IsChecked = _BauPhase.Gerüst
            ' Scaffold phases hide the worker count and Saturday controls.
            If _BauPhase.Gerüst = True Then
                raddtpGerüstStichtag.Visibility = Visibility.Collapsed
                raddtpGerüstStichtag.SelectedDate = _BauPhase.GerüstStichtag
                radnumMitarbeiterAnzahl.Visibility = Visibility.Collapsed
                chkSamstagArbeit.Visibility = Visibility.Collapsed
            Else
                raddtpGerüstStichtag.Visibility = Visibility.Collapsed
            End If

            txtBezeichnung.Text = _BauPhase.Bezeichnung
            chkFremdleistung.IsChecked = _BauPhase.Fremdleistung


            radnumDauer.Value = _BauPhase.Dauer

            chkSamstagArbeit.IsChecked = _BauPhase.SamstagArbeit
            raddtpBeginn.SelectedDate = _BauPhase.Beginn
            ' Shows the stored end date instead of computing it, unlike the date-picker handler.
            txbEnde.Text = _BauPhase.Ende.ToString("dd.MM.yyyy")

            radnumMitarbeiterAnzahl.Value = _BauPhase.MitarbeiterAnzahl

            txtBemerkung.Text = _BauPhase.Bemerkung

            ' Lists "kein Vorgänger" plus non-scaffold phases of the same project and repair kind,
            ' excluding this one. Example: with the items "kein Vorgänger", "Rohbau" and "Dach"
            ' and a stored predecessor equal to Dach's number, index 2 is selected. If no entry
            ' matches, index 0 is selected.
            With radcboVorgänger
                .Items.Clear()
                .Items.Add("kein Vorgänger")
                Dim intVorgängerIndex As Integer = 0
                For Each myBau In AppSettings.ProjektÜbersichtBauphasen
                    If myBau.PrjNr = _BauPhase.PrjNr Then
                        If (_BauPhase.Reparatur = True And myBau.Reparatur = True) _
                        Or (_BauPhase.Reparatur = False And myBau.Reparatur = False) Then
                            If myBau.Gerüst = False Then
                                If myBau.URL <> _URL Then .Items.Add(myBau.Bezeichnung)
                                If _BauPhase.VorgängerBauphase > 0 Then
                                    If _BauPhase.VorgängerBauphase = myBau.Bauphase Then
                                        intVorgängerIndex = .Items.Count - 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                .SelectedIndex = intVorgängerIndex
                ' A scaffold phase cannot have a predecessor, so the list is locked.
                If _BauPhase.Gerüst = True Then
                    .IsEnabled = False
                End If

            End With


            ' The lag spinner is enabled only when a predecessor is stored, matching what
            ' SetStatusVorgänger does on later changes.
            With radnumZeitabstand
                If _BauPhase.VorgängerBauphase > 0 Then
                    .Value = _BauPhase.Verzug
                    .IsEnabled = True
                Else
                    .Value = 0
                    .IsEnabled = False
                End If
            End With

            ' Selects the whole name so typing replaces it at once.
            txtBezeichnung.SelectAll()
            txtBezeichnung.Focus()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Without a predecessor the start date is entered by hand, and if empty it defaults to today
    ''' with a prompt. With a predecessor the picker is disabled and emptied, so the OK handler
    ''' keeps the stored start.
    ''' </summary>
    Private Sub SetStatusVorgänger()
        Try
            If radcboVorgänger.SelectedIndex = 0 Then
                With radnumZeitabstand
                    .Value = 0
                    .IsEnabled = False
                End With
                raddtpBeginn.IsEnabled = True
                If IsNothing(raddtpBeginn.SelectedDate) Then
                    raddtpBeginn.SelectedDate = DateTime.Today
                    MessageBox.Show("Bitte definieren Sie den Beginn der Bauphase.",
                                    "kein Vorgänger definiert.", MessageBoxButton.OK, MessageBoxImage.Information)
                    raddtpBeginn.Focus()
                End If
            Else
                radnumZeitabstand.IsEnabled = True
                raddtpBeginn.IsEnabled = False
                raddtpBeginn.DateTimeWatermarkContent = "wird automatisch berechnet!"
                raddtpBeginn.SelectedDate = Nothing
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Strips special characters from the name and remark whenever either box loses focus.
    ''' </summary>
    Private Sub Event_CheckSonderzeichen_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtBezeichnung.LostFocus, txtBemerkung.LostFocus
        Try
            If TypeOf sender Is TextBox Then
                Dim myTextbox As TextBox = CType(sender, TextBox)
                myTextbox.Text = BZPData.ProjektData.RemoveSonderzeichen(myTextbox.Text)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Only one scaffold phase is allowed per project and repair kind; when another exists, the box
    ''' is unchecked again and nothing else changes. Otherwise the handler offers the configured
    ''' scaffold duration, removes the predecessor and hides the worker and Saturday controls, and
    ''' unchecking restores them.
    ''' </summary>
    Private Sub Event_chkGerüst_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is CheckBox Then
                Dim myCheckBox As CheckBox = CType(sender, CheckBox)
                If myCheckBox.IsChecked = True Then
                    Dim myFoundGerüst = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) f.PrjNr = _BauPhase.PrjNr And
                                       f.Reparatur = _BauPhase.Reparatur And
                                       f.Bauphase <> _BauPhase.Bauphase And
                                       f.Gerüst = True)
                    If Not IsNothing(myFoundGerüst) Then
                        MessageBox.Show("es ist nur eine Bauphase vom Typ: Gerüst zulässig." & vbNewLine &
                                        "Die Bauphase: [" & myFoundGerüst.Bezeichnung & "] wurde bereits als Gerüst-Bauphase definiert.",
                                        "prüfe Bauphasen...",
                                        MessageBoxButton.OK,
                                        MessageBoxImage.Information)
                        myCheckBox.IsChecked = False
                        Return
                    Else
                        If AppSettings.EinstellungenFirma.GerüstVerlängern = 0 Then
                            ' A configured value of 0 is replaced by 28 in the shared company
                            ' settings themselves, so later reads also see 28.
                            AppSettings.EinstellungenFirma.GerüstVerlängern = 28
                        End If
                        If MessageBox.Show("Soll die Dauer der Bauphase (Gerüst) auf: " & AppSettings.EinstellungenFirma.GerüstVerlängern.ToString & " Tage (Wert siehe:  Konfiguration > Gerüstplanung) festgelegt werden?",
                                           " Bauphase vom Typ Gerüst...",
                                           MessageBoxButton.YesNo,
                                           MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            radnumDauer.Value = AppSettings.EinstellungenFirma.GerüstVerlängern
                            If Not IsNothing(raddtpBeginn.SelectedDate) Then
                                txbEnde.Text = DateTimeFunctions.DateBauphaseEnde(CDate(raddtpBeginn.SelectedDate), radnumDauer.Value, chkSamstagArbeit.IsChecked)
                            End If
                        End If
                    End If

                    radcboVorgänger.IsEnabled = False
                    ' Selecting "kein Vorgänger" runs SetStatusVorgänger, which re-enables the
                    ' start picker and fills in today if it is empty.
                    radcboVorgänger.SelectedIndex = 0
                    ' The scaffold reference date defaults to 28 days from today, and the OK
                    ' handler stores it while the box stays checked.
                    raddtpGerüstStichtag.SelectedDate = DateAdd(DateInterval.Day, 28, DateTime.Today)
                    raddtpGerüstStichtag.Visibility = Visibility.Collapsed
                    radnumMitarbeiterAnzahl.Visibility = Visibility.Collapsed

                    chkSamstagArbeit.Visibility = Visibility.Collapsed
                Else
                    radcboVorgänger.IsEnabled = True
                    raddtpGerüstStichtag.Visibility = Visibility.Collapsed
                    radnumMitarbeiterAnzahl.Visibility = Visibility.Visible

                    chkSamstagArbeit.Visibility = Visibility.Visible
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
