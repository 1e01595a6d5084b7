' A WPF dialog that interrupts one construction phase (Bauphase) in the shared
' ProjektÜbersichtBauphasen list by cutting it into two parts with a gap between them. The caller
' sets PrjNr and Reparatur first, then URL, whose setter looks up the phase and fills the form. OK
' checks the chosen interruption start and looks for wage values already recorded for the period.
' It then calls SplitBauphase, which shortens the original phase, adds the second part and
' re-links its successors. HasChanges tells the caller whether the list changed, and
' SplitBauphaseAutoModus is a shared variant that splits a given phase at a cutoff date without
' the dialog.
Imports System.Windows

Partial Public Class BauphaseSplit
    Inherits System.Windows.Window

#Region "Members"
    ''' <summary>
    ''' The phase being split. It stays Nothing until the URL setter finds a match, and
    ''' SplitBauphase edits this object in place inside the shared list.
    ''' </summary>
    Private _BauPhase As CommonPlanBZP.DataObjects.Bauphase
    ''' <summary>
    ''' Set to True only after a successful split via OK, and to False on cancel.
    ''' </summary>
    Public Property HasChanges As Boolean
    ''' <summary>
    ''' Receives the selected phase's UnterbrechungGUID in SetDetailBauphase through its backing
    ''' field.
    ''' </summary>
    Private Property UnterbrechnungGUID As String
    ''' <summary>
    ''' These public fields back URL, PrjNr and Reparatur. The URL setter reads _PrjNr and
    ''' _Reparatur, so both must hold their values before URL is assigned.
    ''' </summary>
    Public _URL As String
    Public _PrjNr As String
    Public _Reparatur As Boolean
#End Region
#Region "Properties"
    ''' <summary>
    ''' Assigning URL triggers the lookup. The first phase in ProjektÜbersichtBauphasen with the
    ''' same project number, URL and Reparatur flag becomes _BauPhase and is shown. With no match
    ''' nothing is loaded.
    ''' </summary>
    Public Property URL As String
        Set(value As String)
            _URL = value
            For Each bp As CommonPlanBZP.DataObjects.Bauphase In ProjektÜbersichtBauphasen
                If bp.PrjNr = _PrjNr AndAlso bp.URL = _URL Then
                    ' And binds tighter than Or, so this is true exactly when both Reparatur flags
                    ' are equal.
                    If _Reparatur And bp.Reparatur Or Not _Reparatur And Not bp.Reparatur Then
                        _BauPhase = bp
                        Call SetDetailBauphase()
                        Exit For
                    End If
                End If
            Next
        End Set
        Get
            Return _URL
        End Get
    End Property
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only and read only by the URL setter, so it must be set before URL.
    ''' </summary>
    Public WriteOnly Property Reparatur As Boolean
        Set(value As Boolean)
            _Reparatur = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' One handler serves both buttons. Only an OK click that passes both checks splits the phase;
    ''' when a check fails, the dialog stays open for correction.
    ''' </summary>
    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                ' The phase's end date, computed from its start, working-day duration and
                ' Saturday-work flag, is the upper bound for the interruption start.
                Dim bpEnde As Date = DateTimeFunctions.DateBauphaseEnde(_BauPhase.Beginn, _BauPhase.Dauer, _BauPhase.SamstagArbeit)
                ' The interruption must begin strictly after the first day and no later than the
                ' end, e.g. a phase from Monday to Friday accepts Tuesday through Friday.
                If raddtpUnterbechungBeginn.SelectedDate <= _BauPhase.Beginn OrElse raddtpUnterbechungBeginn.SelectedDate > bpEnde Then
                    MessageBox.Show("Beginn der Unterbrechung muss innerhalb der Bauphase liegen.", "Bauphase unterbrechen...", MessageBoxButton.OK, MessageBoxImage.Error)
                    raddtpUnterbechungBeginn.Focus()
                    Exit Sub
                End If
                '------> 05.08.2019 + 28787 +
                Dim datStichtag As Date = Date.Today
                ' Asks the data layer whether wage values from cost tracking already exist for
                ' this project between the interruption start and the phase end. Any positive
                ' count blocks the split.
                Dim result As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(_BauPhase.PrjNr, _BauPhase.Reparatur, raddtpUnterbechungBeginn.SelectedDate, bpEnde, datStichtag, 0)
                If result > 0 Then
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & _BauPhase.PrjNr & " bereits Lohnwerte ab dem: " & Convert.ToDateTime(raddtpUnterbechungBeginn.SelectedDate).ToString("dd.MM.yyyy") & " in der Nachkalkulation erfasst." & vbNewLine & "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vor dem: " & Convert.ToDateTime(raddtpUnterbechungBeginn.SelectedDate).ToString("dd.MM.yyyy") & " vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                Call SplitBauphase()
                HasChanges = True
            Else
                HasChanges = False
            End If
            ' Both paths that reach this line close the dialog; failed checks exit earlier and
            ' leave it open.
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Fills the title and read-only fields from _BauPhase. It proposes an interruption starting
    ''' the day after the phase start, lasting 1 day, which passes the OK check whenever the phase
    ''' ends after its first day.
    ''' </summary>
    Private Sub SetDetailBauphase()
        Try
            Me.Title = "Unterbrechung Bauphase: " & _BauPhase.Bezeichnung & vbNewLine & " (Projekt: " & _BauPhase.PrjNr & ")"

            _UnterbrechnungGUID = _BauPhase.UnterbrechungGUID
            Me.txbBauphaseStart.Text = _BauPhase.Beginn.ToString("dd.MM.yy")
            ' Picks the singular or plural day label, e.g. 1 gives "1 Tag" and 5 gives "5 Tage".
            Me.txbBauphaseDauer.Text = _BauPhase.Dauer.ToString + IIf(_BauPhase.Dauer > 1, " Tage", " Tag")
            Me.txbBauphaseEnde.Text = _BauPhase.Ende.ToString("dd.MM.yy")
            Me.raddtpUnterbechungBeginn.SelectedDate = DateAdd(DateInterval.Day, 1, _BauPhase.Beginn)
            Me.radnumUnterbrechungDauer.Value = 1
            Me.raddtpUnterbechungBeginn.Focus()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Splits a given phase at a cutoff date without the dialog; the first part keeps its object
    ''' and the second is appended to ProjektÜbersichtBauphasen. Unlike SplitBauphase, it respects
    ''' holidays and Saturday work and takes the new number from the in-memory list. It sets no
    ''' Ende, Aufwand or predecessor links, shows errors instead of rethrowing, and does nothing for
    ''' a Nothing phase.
    ''' </summary>
    Public Shared Sub SplitBauphaseAutoModus(pBauphase As CommonPlanBZP.DataObjects.Bauphase, pdatStichtagSplit As Date)
        Try
            If Not IsNothing(pBauphase) Then
                '------------> Prüfe ob gewählter Beginn ein Feiertag oder ein Sonntag ist, ggf. zukünftiges Datum
                Dim bolFound As Boolean
                Dim strFeiertag As String = ""
                ' Moves the cutoff forward one day at a time until it is a working day: not a
                ' holiday, not a Sunday, and not a Saturday unless the phase has Saturday work.
                ' E.g. a Saturday cutoff without Saturday work becomes the following Monday, if
                ' that is no holiday.
                Do While True
                    bolFound = False
                    If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(pdatStichtagSplit, strFeiertag) Then
                        bolFound = True
                    Else
                        'Prüfen ob Beginn Sonntag ist: 
                        If Weekday(pdatStichtagSplit, FirstDayOfWeek.Sunday) = vbSunday Then
                            bolFound = True
                        ElseIf Weekday(pdatStichtagSplit, FirstDayOfWeek.Sunday) = vbSaturday And pBauphase.SamstagArbeit = False Then
                            bolFound = True
                        End If
                    End If
                    If bolFound Then
                        '-------> Neues Datum PLUS 1 Tag
                        pdatStichtagSplit = DateAdd(DateInterval.Day, 1, pdatStichtagSplit)
                    Else
                        Exit Do
                    End If
                Loop

                '----------> Bauphasen Split
                Dim lngOrgDauer As Integer = pBauphase.Dauer
                Dim lngOrgArbeitstage As Integer = 0
                '----> berechne neuen  Endtermin
                Dim datTmp As Date = pBauphase.Beginn
                ' Counts working days from the phase start up to, but excluding, the cutoff, using
                ' the same holiday, Sunday and Saturday rules. E.g. a start on Monday with a
                ' Thursday cutoff and no holidays counts Monday to Wednesday, giving 3.
                Do While datTmp < pdatStichtagSplit
                    If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(datTmp, strFeiertag) = False Then
                        If Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSunday Then
                            '----> logisch, keine Sonntagsarbeit
                            lngOrgArbeitstage = lngOrgArbeitstage + 0
                        ElseIf Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSaturday Then
                            'Bei 7 bedeutet Samstagsarbeit erforderlich!!
                            If pBauphase.SamstagArbeit Then
                                lngOrgArbeitstage = lngOrgArbeitstage + 1
                            End If
                        Else
                            lngOrgArbeitstage = lngOrgArbeitstage + 1
                        End If
                    End If
                    '----> nächster Tag
                    datTmp = DateAdd(DateInterval.Day, 1, datTmp)
                Loop

                ' The first part keeps only the days before the cutoff; Ende and Aufwand are
                ' cleared rather than recomputed.
                pBauphase.Dauer = lngOrgArbeitstage
                pBauphase.Ende = Nothing
                pBauphase.Aufwand = Nothing

                '--------> new Bauphase
                Dim newBauphase As New CommonPlanBZP.DataObjects.Bauphase()

                '----> get new BauphasenID
                Dim lngneuBauphasenID As Integer = 0
                ' The new number is one above the highest among entries sharing pBauphase's
                ' project and Reparatur flag, or 1 if none do.
                Dim lstTmp As List(Of CommonPlanBZP.DataObjects.Bauphase) = ProjektÜbersichtBauphasen.FindAll(Function(bp) bp.PrjNr = pBauphase.PrjNr AndAlso bp.Reparatur = pBauphase.Reparatur)
                For Each bptmp As CommonPlanBZP.DataObjects.Bauphase In lstTmp
                    If bptmp.Bauphase > lngneuBauphasenID Then lngneuBauphasenID = bptmp.Bauphase
                Next
                lngneuBauphasenID = lngneuBauphasenID + 1

                With newBauphase
                    .Aufwand = Nothing
                    .Bauphase = lngneuBauphasenID
                    .Beginn = pdatStichtagSplit
                    .Bemerkung = String.Empty
                    .Bezeichnung = "Bauphase-" & lngneuBauphasenID.ToString
                    .Checked = False
                    .ColorIndex = pBauphase.ColorIndex
                    ' The second part gets the remaining days, starting on the cutoff date, e.g.
                    ' an original Dauer of 10 with 3 days before the cutoff leaves 7.
                    .Dauer = lngOrgDauer - lngOrgArbeitstage
                    .Ende = Nothing
                    .Fremdleistung = pBauphase.Fremdleistung
                    .MitarbeiterAnzahl = pBauphase.MitarbeiterAnzahl
                    .MitarbeiterNachkalk = pBauphase.MitarbeiterNachkalk
                    .PA_Index = pBauphase.PA_Index
                    .PrjNr = pBauphase.PrjNr
                    .Reparatur = pBauphase.Reparatur
                    .SamstagArbeit = pBauphase.SamstagArbeit
                    .Sonderfall = pBauphase.Sonderfall
                    .ToolTip = String.Empty
                    .UnterbrechungGUID = String.Empty
                    .UpdateWinPlanerMitarbeiter = False
                    ' A fresh GUID gives the new part its own URL, the key the URL setter uses to
                    ' find a phase.
                    .URL = Guid.NewGuid.ToString
                End With
                ProjektÜbersichtBauphasen.Add(newBauphase)
                '<----------
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Performs the interactive split using the chosen interruption start and length. The original
    ''' phase becomes part "-1", ending before the interruption, and a new part "-2" starts after
    ''' it. Phases that followed the original now follow part "-2", and errors propagate to the OK
    ''' handler.
    ''' </summary>
    Private Sub SplitBauphase()
        Try
            Dim datStart As Date = _BauPhase.Beginn
            Dim lngDauer As Integer = _BauPhase.Dauer
            Dim boolRepar As Boolean = _BauPhase.Reparatur
            Dim datEnde As Date = raddtpUnterbechungBeginn.SelectedDate
            Dim lngVerzug As Integer = CInt(radnumUnterbrechungDauer.Value)
            Dim strNewBez As String = _BauPhase.Bezeichnung
            Dim lngNewDauer As Integer = 0 'vor Beginn Unterbrechung
            Dim datTmp As Date = datStart
            Dim lngQuellePhase As Integer = _BauPhase.Bauphase
            Dim strVorgaengerBaupahse As String = _BauPhase.VorgängerBauphaseBezeichnung
            '---------------------->>>
            Do While datTmp < datEnde
                '-------> neues Datum ermitteln
                datTmp = DateAdd(DateInterval.Day, 1, datTmp)
                ' The loop steps one day forward and then counts that day unless it is a Saturday
                ' or Sunday, ignoring holidays and Saturday work. It therefore counts weekdays
                ' from the day after the start through the interruption start, e.g. start Monday,
                ' interruption Thursday: Tuesday, Wednesday and Thursday give 3.
                If Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSaturday Then
                ElseIf Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSunday Then
                Else
                    lngNewDauer = lngNewDauer + 1
                End If
            Loop
            '-------> update Saftblatt bis Unterbrechung Ende 1. Teil
            _BauPhase.Dauer = lngNewDauer
            ' Derives the new end of the first part from its start and the shortened duration.
            _BauPhase.Ende = DateTimeFunctions.DateBauphaseEnde(_BauPhase.Beginn, lngNewDauer, _BauPhase.SamstagArbeit)
            Dim strUnterbGUID As String = ""
            ' An existing interruption GUID is reused, so repeated splits of one phase chain share
            ' a single value, and both parts carry it.
            If String.IsNullOrEmpty(_BauPhase.UnterbrechungGUID) Then
                strUnterbGUID = Guid.NewGuid.ToString
            Else
                strUnterbGUID = _BauPhase.UnterbrechungGUID
            End If
            _BauPhase.UnterbrechungGUID = strUnterbGUID
            ' Effort is days times staff, e.g. 3 days with 2 workers gives 6. The second part gets
            ' the rest of the original days the same way.
            _BauPhase.Aufwand = lngNewDauer * _BauPhase.MitarbeiterAnzahl
            ' From here on _BauPhase.Bezeichnung carries the "-1" suffix, and the new part's
            ' Bemerkung and predecessor name pick that up.
            _BauPhase.Bezeichnung = strNewBez & "-1"

            '-------> neue BauphaseDauer ermitteln nach der Unterbrechung
            Dim newBauphase As New CommonPlanBZP.DataObjects.Bauphase()
            newBauphase.Aufwand = (lngDauer - lngNewDauer) * _BauPhase.MitarbeiterAnzahl
            ' The new number comes from the data layer's maximum for this project and Reparatur
            ' flag, not from the in-memory list.
            newBauphase.Bauphase = BZPData.ProjektData.GetBauphaseMax(_PrjNr, boolRepar) + 1

            '-------> berechne Start der Phase 
            '------->> Start neu starten mit neuem Offset
            datTmp = _BauPhase.Beginn

            '------>> SEP
            'neuen Bauphasenbeginn berechnen mit Unterbrechung
            datTmp = DateAdd(DateInterval.Day, CDbl(_BauPhase.Dauer), datTmp)
            'Verzug hinzu addieren
            datTmp = DateAdd(DateInterval.Day, CDbl(lngVerzug), datTmp)
            'prüfen ob WE dann + 1 whg.
            If Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSaturday Then datTmp = DateAdd(DateInterval.Day, 2, datTmp) Else If Weekday(datTmp, FirstDayOfWeek.Sunday) = vbSunday Then datTmp = DateAdd(DateInterval.Day, 1, datTmp)
            '<------
            newBauphase.Beginn = datTmp
            ' The start assigned above is the first part's start plus its new duration and the
            ' interruption length, all as calendar days, moved to Monday if it lands on a weekend.
            ' E.g. start Monday, 3 days and a 1-day interruption give Friday; a 2-day interruption
            ' lands on Saturday and moves to Monday. The remaining days are e.g. 10 − 3 = 7.
            newBauphase.Dauer = lngDauer - lngNewDauer
            newBauphase.SamstagArbeit = _BauPhase.SamstagArbeit
            newBauphase.Ende = DateTimeFunctions.DateBauphaseEnde(datTmp, newBauphase.Dauer, newBauphase.SamstagArbeit)
            newBauphase.Bemerkung = "Unterbrechung der Bauphase: " & _BauPhase.Bezeichnung
            newBauphase.Bezeichnung = strNewBez & "-2"
            newBauphase.ColorIndex = _BauPhase.ColorIndex
            newBauphase.PA_Index = _BauPhase.PA_Index
            newBauphase.MitarbeiterAnzahl = _BauPhase.MitarbeiterAnzahl
            newBauphase.PrjNr = _BauPhase.PrjNr
            newBauphase.URL = Guid.NewGuid.ToString
            newBauphase.Verzug = lngVerzug 'Pause 1. Teil zu 2. Teil
            ' Part "-2" follows the original phase number and carries the interruption length as
            ' its Verzug.
            newBauphase.VorgängerBauphase = _BauPhase.Bauphase
            newBauphase.VorgängerBauphaseBezeichnung = _BauPhase.Bezeichnung
            newBauphase.UnterbrechungGUID = strUnterbGUID
            newBauphase.Reparatur = _BauPhase.Reparatur
            newBauphase.KO_Index = _BauPhase.KO_Index
            ' Added before the loop below, so the loop must skip it, because its predecessor is
            ' the original phase too.
            ProjektÜbersichtBauphasen.Add(newBauphase)

            '------> vormaligen Vorgänger bei Folgephase aktualisieren
            For Each bp As CommonPlanBZP.DataObjects.Bauphase In ProjektÜbersichtBauphasen
                ' Uses the same flag test as the URL setter, so only phases of this project with
                ' the same Reparatur flag are re-linked.
                If boolRepar And bp.Reparatur Or Not boolRepar And Not bp.Reparatur Then
                    If bp.PrjNr = _PrjNr Then
                        If bp.VorgängerBauphase = lngQuellePhase Then
                            If bp.Bauphase = newBauphase.Bauphase Then
                            Else
                                ' Former successors of the original phase now point to part "-2"
                                ' by number and name, keeping the chain original, part "-2",
                                ' successors.
                                bp.VorgängerBauphase = newBauphase.Bauphase
                                bp.VorgängerBauphaseBezeichnung = newBauphase.Bezeichnung
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' The OK handler shows the error and keeps the dialog open, so HasChanges stays False.
            Throw
        End Try
    End Sub

End Class
