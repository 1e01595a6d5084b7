Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Public Class VelveLorImport
    ''' <summary>
    ''' This is set on the first row-details load and stays set, so the window keeps the extra 150
    ''' pixels of height.
    ''' </summary>
    Private _bolLoadingRowDetails As Boolean = False
    Private Const _MaxHeight As Int32 = 800
    Public Shared Event RefreshProjektÜbersicht(ByVal PrjNr As String, ByVal pbolReparatur As Boolean)

#Region "Property Procedures..."
    Private _ProjektVelvelor As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor
    Public Property ProjektVelvelor As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor
        Get
            Return _ProjektVelvelor
        End Get
        Set(value As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor)
            _ProjektVelvelor = value
        End Set
    End Property

    Private _NachtragSchlüssel As List(Of String)
    ''' <summary>
    ''' These keys are passed unchanged to the import call on OK.
    ''' </summary>
    Public Property NachtragSchlüssel As List(Of String)
        Get
            Return _NachtragSchlüssel
        End Get
        Set(value As List(Of String))
            _NachtragSchlüssel = value
        End Set
    End Property

#End Region
    Public Sub CalculateWindowHeight()
        Try
            If Not IsNothing(radgrdVelveLor.ItemsSource) Then
                Dim _Regelpositionen As List(Of DataObjects.ProjektPositionVelveLor) = radgrdVelveLor.ItemsSource
                ' Example: 10 phases give 200 + 300 = 500 pixels, or 650 once details are shown.
                ' 25 phases would give 950, which is capped at 800.
                Me.Height = 200 + _Regelpositionen.Count * 30
                If _bolLoadingRowDetails = True Then
                    Me.Height = Me.Height + 150
                End If
                If Me.Height > _MaxHeight Then
                    Me.Height = _MaxHeight
                End If
                Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_btnCancelOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                Dim strMSG As String = ""
                If radgrdVelveLor.ItemsSource.Count > 0 Then
                    Dim StrBauleiter As String = ""

                    ' If no site manager is chosen but some exist, the user is asked. Yes opens
                    ' the list and leaves the dialog open so one can be picked. No continues with
                    ' an empty site manager.
                    If IsNothing(radcboBauleiter.SelectedItem) AndAlso radcboBauleiter.Items.Count > 0 Then
                        If MessageBox.Show("Wollen Sie dem Projekt '" & _ProjektVelvelor.PrjNr & "' einen Bauleiter zuordnen?" & vbCrLf & "Info: Sie können den Bauleiter auch nachträglich über die Funktion 'Projektdaten bearbeiten' festlegen.", "Zuordnung Bauleiter...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            radcboBauleiter.IsDropDownOpen = True
                            Exit Sub
                        End If
                    ElseIf Not IsNothing(radcboBauleiter.SelectedItem) Then
                        StrBauleiter = CType(radcboBauleiter.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag
                    End If

                    Dim intProjektart As Int32 = 0
                    If Not IsNothing(radcboProjektart.SelectedItem) Then
                        ' Project type 0 is passed when none is selected.
                        intProjektart = CType(radcboProjektart.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag
                    End If

                    Dim bolImportOhneBauphasen As Boolean = IIf(chkImportOhneBauphasen.IsChecked.Value = True, True, False)

                    If BZPData.ProjektData.ImportDataProjektVelveLor(_ProjektVelvelor, raddtpBeginn.SelectedDate, raddtpEndeFix.SelectedDate, StrBauleiter, radgrdVelveLor.ItemsSource, intProjektart, strMSG, _NachtragSchlüssel, bolImportOhneBauphasen) Then
                        ' The event is Shared, so every subscriber is told about the import,
                        ' whichever window instance raised it.
                        RaiseEvent RefreshProjektÜbersicht(_ProjektVelvelor.PrjNr, _ProjektVelvelor.Reparatur)
                    Else
                        ' A failed import with no message text ends silently.
                        If String.IsNullOrEmpty(strMSG) = False Then
                            MessageBox.Show("Folgender Fehler ist beim Import der Daten aus VelveLor aufgetreten: " & strMSG, "", MessageBoxButton.OK, MessageBoxImage.Error)
                        End If
                    End If
                End If
            End If
            ' The window closes after Cancel, after an empty grid, and after both a successful and
            ' a failed import.
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_chkIstGerüst_Checked(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is CheckBox Then
                Dim chkIstGerüst As CheckBox = sender
                ' Unchecking only clears the bound flag. Dauer and Personen keep their current
                ' values.
                If chkIstGerüst.IsChecked = True Then
                    Dim strBauphase As String = CInt(CType(sender, CheckBox).Tag)
                    Dim _Projektposition As DataObjects.ProjektPositionVelveLor = CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor)).Find(Function(f) f.Bauphase = strBauphase)
                    ' Only one phase may be marked as scaffolding. If another phase already
                    ' carries the flag, this phase's flag is reset and nothing else changes.
                    Dim _ProjektpositionGerüst As DataObjects.ProjektPositionVelveLor = CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor)).Find(Function(f) f.IstGerüst = True And f.Bauphase <> strBauphase)

                    If Not IsNothing(_ProjektpositionGerüst) Then
                        MessageBox.Show("Sie dürfen nur eine Bauphase als Gerüst definieren." & vbCrLf & "Bitte löschen Sie bei Bedarf das Kennzeichen 'Gerüst' bei Bauphase: " & _ProjektpositionGerüst.BauphaseBez, "prüfe Bauphase vom Typ: Geüst...", MessageBoxButton.OK, MessageBoxImage.Information)
                        _Projektposition.IstGerüst = False
                        radgrdVelveLor.Rebind()
                        Exit Sub
                    End If

                    Dim intPersonen As Int32 = _Projektposition.Personen
                    Dim intDauer As Int32 = _Projektposition.Dauer
                    If Not IsNothing(_Projektposition) Then
                        Dim frmGerüst As New ImportPositionManuell
                        With frmGerüst
                            With _Projektposition
                                ' Scaffolding is planned with exactly one person. The count field
                                ' in the dialog is disabled to keep it that way.
                                .Personen = 1
                                ' An unset extension period of 0 is replaced by 28 days, and that
                                ' value is written back to the company settings.
                                If AppSettings.EinstellungenFirma.GerüstVerlängern = 0 Then
                                    AppSettings.EinstellungenFirma.GerüstVerlängern = 28
                                End If
                                .Dauer = AppSettings.EinstellungenFirma.GerüstVerlängern
                                'Damit ist Zeitausgleich erst gegeben.
                            End With
                            With .txbInfo
                                .Text = "Das Gerüst wird für die Dauer von:  " & AppSettings.EinstellungenFirma.GerüstVerlängern.ToString & " eingeplant. Die Anzahl der Mitarbeiter kann nicht verändert werden."
                                .Foreground = New SolidColorBrush(Colors.Red)
                            End With
                            .ProjektPositionVelveLor = _Projektposition
                            .radnumMitarbeiter.IsEnabled = False
                            .ShowDialog()
                            ' On cancel, the previous Dauer and Personen are restored and the
                            ' scaffold flag is cleared again, because the box is checked at this
                            ' point.
                            If .Canceled = True Then
                                With _Projektposition
                                    .IstGerüst = If(chkIstGerüst.IsChecked = True, False, True)
                                    .Dauer = intDauer
                                    .Personen = intPersonen
                                End With
                            End If
                            radgrdVelveLor.Rebind()
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radbtnBauphasenKomprimieren_Click(sender As Object, e As RoutedEventArgs) Handles radbtnBauphasenKomprimieren.Click
        Try
            Dim _Projektpositionen As List(Of DataObjects.ProjektPositionVelveLor) = radgrdVelveLor.ItemsSource
            If _Projektpositionen.Count > 1 Then
                If MessageBox.Show("Wollen Sie die " & _Projektpositionen.Count.ToString & " Bauphasen in eine Bauphase zusammenfassen?", "Bauphasen komprimieren....", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    Dim _ProjektpositionenKompakt As New List(Of DataObjects.ProjektPositionVelveLor)
                    _ProjektpositionenKompakt.Add(New DataObjects.ProjektPositionVelveLor With {
                        .ArbeitsStd = 0,
                        .Arbeitstage = 0,
                        .Bauphase = 1,
                        .BauphaseBez = "Bauphase Projekt: " & _Projektpositionen(0).PrjNr,
                        .Dauer = 0,
                        .Lohnminuten = 0,
                        .Personen = 0,
                        .Positionen = "",
                        .PrjNr = _Projektpositionen(0).PrjNr})
                    For Each Projektposition As DataObjects.ProjektPositionVelveLor In _Projektpositionen
                        ' The merged phase keeps only the summed wage minutes. Each source phase's
                        ' positions are appended under its own name as a heading, so the detail
                        ' text still shows where each block came from.
                        With _ProjektpositionenKompakt(0)
                            .Lohnminuten += Projektposition.Lohnminuten
                            .Positionen += vbCrLf & Projektposition.BauphaseBez & ":" & vbCrLf & Projektposition.Positionen
                        End With
                    Next
                    With _ProjektpositionenKompakt(0)
                        ' Merged phase effort example: 4500 wage minutes at 8 hours per day gives
                        ' 75 hours and 9.38 working days. With 2 people that is 4.69 days, and
                        ' Dauer becomes 5.
                        .Arbeitstage = Math.Round(.Lohnminuten / 60 / AppSettings.ArbeitsstundenProTag, 2)
                        .ArbeitsStd = Math.Round(.Lohnminuten / 60, 2)
                        ' When AnzahlMitarbeiterAutoStart is 0, one person is used, so the
                        ' division below is never by zero.
                        .Personen = IIf(AppSettings.AnzahlMitarbeiterAutoStart = 0, 1, AppSettings.AnzahlMitarbeiterAutoStart)
                        .Dauer = .Arbeitstage / .Personen
                        ' A fractional remainder is rounded up to a whole day, as the grid tooltip
                        ' promises.
                        If .Dauer Mod 1 > 0 Then
                            .Dauer = Int(.Dauer) + 1
                        Else
                            .Dauer = Int(.Dauer)
                        End If
                    End With

                    With radgrdVelveLor
                        .ItemsSource = _ProjektpositionenKompakt
                        .Rebind()
                    End With
                    ' The button is disabled after merging, because the grid now holds a single
                    ' phase and a second merge has nothing to combine.
                    radbtnBauphasenKomprimieren.IsEnabled = False
                    MessageBox.Show("Korrigieren Sie bitte noch den Bezeichnungstext der Bauphase.", "Zusammenfassung abgeschlossen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                End If
            Else
                MessageBox.Show("Für die Zusammenfassung benötigen Sie min. zwei Bauphasen.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radbtnMitarbeiterAuswahlClose_Click(sender As Object, e As RoutedEventArgs)
        Dim radbtn As RadButton = sender
        Try
            If TypeOf radbtn.Parent Is RadComboBox Then
                Dim radcbo As RadComboBox = CType(radbtn.Parent, RadComboBox)
                radcbo.IsDropDownOpen = False
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radcboMitarbeiter_DropDownOpened(sender As Object, e As EventArgs)
        Dim radcbo As RadComboBox = sender
        Try
            With radcbo
                ' The checkbox list is built only on the first opening. The OK button is always
                ' the last item and just closes the drop-down.
                If .Items.Count = 0 And AppSettings.Mitarbeiter.Count > 0 Then
                    For Each ls As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                        With .Items
                            Dim chkbox As New CheckBox
                            chkbox.Content = ls.Name1
                            chkbox.Tag = ls.Nummer
                            chkbox.IsChecked = False
                            .Add(chkbox)
                        End With
                    Next
                    Dim btn As New RadButton
                    btn.Content = "OK"
                    AddHandler btn.Click, AddressOf Event_radbtnMitarbeiterAuswahlClose_Click
                    .Items.Add(btn)
                End If

                Dim strMitarbeiter() As String 'MitarbeiterNachkalk
                ' Every opening re-syncs the checkboxes from the phase's semicolon-separated list
                ' of employee numbers. An empty or missing list leaves them all unchecked.
                For Each lc As DataObjects.ProjektPositionVelveLor In CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor))
                    If lc.Bauphase = radcbo.Tag Then
                        If Not IsNothing(lc.MitarbeiterNachkalk) Then
                            strMitarbeiter = lc.MitarbeiterNachkalk.Split(";")
                        End If

                        For Each ls In radcbo.Items
                            If TypeOf ls Is CheckBox Then
                                Dim NumMitarbeiter As String = CType(ls, CheckBox).Tag
                                If IsNothing(strMitarbeiter) Then
                                    CType(ls, CheckBox).IsChecked = False
                                Else
                                    If Array.IndexOf(strMitarbeiter, NumMitarbeiter) >= 0 Then
                                        CType(ls, CheckBox).IsChecked = True
                                    Else
                                        CType(ls, CheckBox).IsChecked = False
                                    End If
                                End If
                            End If
                        Next
                        Exit For
                    End If
                Next
            End With
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radcboMitarbeiter_DropDownClosed(sender As Object, e As EventArgs)
        Dim radcbo As RadComboBox = sender
        Dim intAnz As Int32 = 0
        Dim strPersonen As String = ""
        Try
            For Each ls In radcbo.Items
                If TypeOf ls Is CheckBox Then
                    If CType(ls, CheckBox).IsChecked = True Then
                        intAnz += 1
                        strPersonen += CType(ls, CheckBox).Tag + ";"
                    End If
                End If
            Next
            If strPersonen.EndsWith(";") Then
                strPersonen = strPersonen.Substring(0, strPersonen.Length - 1)
            End If
            ' Example: when employees 3 and 7 are checked, the list becomes "3;7" and Personen
            ' becomes 2. When none are checked, Personen is 1 and the list is empty.
            For Each lc As DataObjects.ProjektPositionVelveLor In CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor))
                If lc.Bauphase = radcbo.Tag Then
                    lc.Personen = IIf(intAnz = 0, 1, intAnz)
                    lc.MitarbeiterNachkalk = strPersonen
                    Exit For
                End If
            Next

            radgrdVelveLor.Rebind()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radcboMitarbeiter_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' The text is cleared because the checkboxes, not a single combo selection, carry the
            ' choice.
            CType(sender, RadComboBox).Text = ""
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radgrdVelveLor_LoadingRowDetails(sender As Object, e As GridViewRowDetailsEventArgs) Handles radgrdVelveLor.LoadingRowDetails
        Dim oSelected As DataObjects.ProjektPositionVelveLor = radgrdVelveLor.SelectedItem
        Dim _Template As VelveLorDetailsTemplate = CType(e.DetailsElement, VelveLorDetailsTemplate)
        Try
            If Not IsNothing(oSelected) Then
                If oSelected.Positionen.Length > 0 Then
                    _Template.txbPositionen.Text = oSelected.Positionen
                Else
                    _Template.txbPositionen.Text = "Bauphase beinhaltet keine Positionen."
                End If
            End If
            ' Row details add 150 pixels only once. Later detail rows do not resize the window
            ' again.
            If _bolLoadingRowDetails = False Then
                _bolLoadingRowDetails = True
                CalculateWindowHeight()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radnumPersonen_ValueChanged(sender As Object, e As RadRangeBaseValueChangedEventArgs)
        Try
            Dim radnumPersonen As RadNumericUpDown = sender
            Dim _Projektpositionen As List(Of DataObjects.ProjektPositionVelveLor) = radgrdVelveLor.ItemsSource
            For Each pp As DataObjects.ProjektPositionVelveLor In _Projektpositionen
                If pp.Bauphase = radnumPersonen.Tag Then
                    If Not String.IsNullOrEmpty(pp.MitarbeiterNachkalk) Then
                        ' If the typed crew size differs from the number of named employees, the
                        ' named list is cleared so that both agree. Example: "3;7" with a new
                        ' value of 3 clears the list.
                        If e.NewValue <> pp.MitarbeiterNachkalk.Split(";").Count Then
                            MessageBox.Show("Durch diese Änderung wird die Mitarbeiterzuordnung (namentlich) zurückgesetzt.", "numerische Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                            pp.MitarbeiterNachkalk = ""
                        End If
                    End If
                    Exit For
                End If
            Next
            ' The end date is recalculated on every crew size change, since Dauer feeds the total.
            CalcProjektEnde()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub InitControls()
        Try
            Me.radgrdVelveLor.ToolTip = "In der Spalte 'Bezeichnung' können Sie die Bauphasen nach ihren Bedürfnissen benennen." & vbCrLf &
                                "In den Spalten 'Lohnminuten' und 'Arbeitstage' wird der Aufwand pro Bauphase dargestellt." & vbCrLf &
                                "In Spalte 'Anzahl Mitarbeiter' können Sie definieren wieviele Mitarbeiter eingesetzt werden." & vbCrLf &
                                "In Spalte 'Dauer' wird der erforderliche Zeitaufwand (resultierend aus Arbeitstage und Anzahl Mitarbeiter) berechnet." & vbCrLf &
                                "Dieser Wert wird immer aufgerundet."


            Dim datumstart As Date = Date.Today
            ' A start date that falls on a Saturday moves forward 2 days, and one on a Sunday
            ' moves forward 1 day, so the default start is always a weekday.
            If Weekday(datumstart) = vbSaturday Then
                datumstart = DateAdd(DateInterval.Day, 2, datumstart)
            ElseIf Weekday(datumstart) = vbSunday Then
                datumstart = DateAdd(DateInterval.Day, 1, datumstart)
            End If
            Me.raddtpBeginn.SelectedDate = datumstart

            ' The "import without phases" default follows the company's planning view.
            ' Kolonnenplanung checks it, Standard clears it, and any other view keeps the XAML
            ' default of unchecked.
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                chkImportOhneBauphasen.IsChecked = True
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                chkImportOhneBauphasen.IsChecked = False
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' The window language is set to the current culture, so date pickers and formatted grid
    ''' columns follow the user's locale instead of WPF's en-US default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
            Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub VelveLorImport_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        With radcboBauleiter
            .Items.Clear()
            ' The employee list is loaded once into the shared settings and reused by the employee
            ' drop-downs.
            If IsNothing(AppSettings.Mitarbeiter) Then
                AppSettings.Mitarbeiter = BZPData.ProjektData.GetDataMitarbeiter(True, True)
            End If
            For Each lc As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                With .Items
                    Dim rg As New RadComboBoxItem
                    rg.Content = lc.Name1
                    rg.Tag = lc.Nummer
                    rg.IsSelected = IIf(lc.Nummer = AppSettings.BauleiterPersNr, True, False)
                    .Add(rg)
                End With
            Next
            ' The site manager combo box is hidden when there are no employees. That also skips
            ' the question on OK, since the list is then empty.
            If AppSettings.Mitarbeiter.Count = 0 Then
                .Visibility = Visibility.Collapsed
            End If
        End With

        With radcboProjektart
            .Items.Clear()
            Dim bolHit As Boolean = False
            For Each lsP As DataObjects.ProjektArt In AppSettings.ProjektArten
                Dim bolSelect As Boolean = False
                ' Project types are matched by trimmed, case-insensitive name.
                If String.IsNullOrEmpty(AppSettings.Projektart) = False AndAlso lsP.Bezeichnung.Trim.ToUpper = AppSettings.Projektart.Trim.ToUpper Then
                    bolSelect = True
                    bolHit = True
                End If
                With .Items
                    Dim rg As New RadComboBoxItem
                    rg.Content = lsP.Bezeichnung
                    rg.Tag = lsP.PA_Index
                    rg.IsSelected = bolSelect
                    .Add(rg)
                End With
            Next

            ' A configured project type that is not in the list is added with the highest existing
            ' index plus one; for example, indexes 1, 2 and 5 give 6. It is then stored, the list
            ' is reloaded, and the main window's project type grid is refreshed.
            If String.IsNullOrEmpty(AppSettings.Projektart) = False And bolHit = False Then
                'Bekannte Projektart ergänzen
                Dim intPA_Index As Integer = 0
                For Each lsP As DataObjects.ProjektArt In AppSettings.ProjektArten
                    If lsP.PA_Index > intPA_Index Then
                        intPA_Index = lsP.PA_Index
                    End If
                Next

                Dim objProjektart As New DataObjects.ProjektArt
                objProjektart.Bezeichnung = AppSettings.Projektart
                objProjektart.MediaBrush = New SolidColorBrush(Colors.White)
                objProjektart.MediaColor = Colors.LightGray
                objProjektart.PA_Index = CLng((intPA_Index + 1).ToString())
                BZPData.ProjektData.InsertProjektart(objProjektart)
                AppSettings.ProjektArten = BZPData.ProjektData.GetDataProjektArten

                With radcboProjektart.Items
                    Dim rg As New RadComboBoxItem
                    rg.Content = objProjektart.Bezeichnung
                    rg.Tag = objProjektart.PA_Index
                    rg.IsSelected = True
                    .Add(rg)
                End With

                CType(My.Application.MainWindow, Main).radgrdProjektArten.ItemsSource = AppSettings.ProjektArten
            End If

            If IsNothing(AppSettings.ProjektArten) Then
                AppSettings.ProjektArten = BZPData.ProjektData.GetDataProjektArten
            End If

            ' This runs on load so the calculated end date is filled in before the user changes
            ' anything.
            CalcProjektEnde()
        End With
    End Sub
    Private Sub CalcProjektEnde()
        Try
            Dim intDauer As Int32 = 0
            ' The total duration is the sum of every phase's Dauer, so the phases are planned back
            ' to back with no overlap.
            For Each lc As DataObjects.ProjektPositionVelveLor In CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor))
                intDauer += lc.Dauer
            Next

            Dim intTage As Int32 = 0
            Dim datEndeKalk As Date = raddtpBeginn.SelectedDate.Value
            ' The end date is found by stepping forward from Beginn until Dauer - 1 more workdays
            ' have been counted. Saturdays, Sundays and holidays reported by IsFeiertag are passed
            ' over without being counted. Beginn itself is counted as the first day and is not
            ' checked. Example: a Friday start with a total Dauer of 3 gives Tuesday (Friday,
            ' Monday, Tuesday). With a total of 0 or 1, the end is the start date.
            While intTage < (intDauer - 1)
                datEndeKalk = datEndeKalk.AddDays(1)
                ' Weekday uses Sunday as the first day of the week, so 1 is Sunday and 7 is
                ' Saturday.
                Dim bolWochenende As Boolean = (Weekday(datEndeKalk) = vbSaturday Or Weekday(datEndeKalk) = vbSunday)
                Dim strFeiertag As String = ""
                If bolWochenende Or CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(datEndeKalk, strFeiertag) Then

                Else
                    intTage += 1
                End If
            End While

            raddtpEndeKalk.SelectedDate = datEndeKalk
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_raddtpBeginn_LostFocus(sender As Object, e As RoutedEventArgs) Handles raddtpBeginn.LostFocus
        Try
            CalcProjektEnde()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radbtnManuell_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim strBauphase As String = CInt(CType(sender, RadButton).Tag)
            Dim _Projektposition As DataObjects.ProjektPositionVelveLor = CType(radgrdVelveLor.ItemsSource, List(Of DataObjects.ProjektPositionVelveLor)).Find(Function(f) f.Bauphase = strBauphase)
            If Not IsNothing(_Projektposition) Then
                Dim frmManu As New ImportPositionManuell
                With frmManu
                    .ProjektPositionVelveLor = _Projektposition
                    .ShowDialog()
                    ' The grid is rebound only when the manual dialog was confirmed.
                    If .Canceled = False Then
                        radgrdVelveLor.Rebind()
                    End If
                End With
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
