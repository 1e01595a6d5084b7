' A WPF dialog that assigns employees to one Bauphase, found by the URL passed to the constructor
' in AppSettings.ProjektÜbersichtBauphasen. When the window loads, InitControls fills the grid
' with employees still active at the phase start and adds their entries from the period data. It
' then pre-checks the passed selection and shows the staffing level through SetBesetzung. Row
' clicks, the chkMitarbeiterzuordnung box and the Kolonne combo all change the checked state
' against each other. OK writes the chosen numbers into the phase, reports conflicts and closes
' with Cancel set to False.
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports CommonPlanBZP
Public Class MitarbeiterZuordnung
    ''' <summary>
    ''' Lookup key for the phase in AppSettings.ProjektÜbersichtBauphasen; both InitControls and the
    ''' OK handler search by it.
    ''' </summary>
    Private _strURL As String
    ''' <summary>
    ''' Employees to pre-check; replaced by the constructor argument and matched by Nummer in
    ''' SetMitarbeiterSelected.
    ''' </summary>
    Private _MitarbListSelected As New List(Of DataObjects.Mitarbeiter)
    ''' <summary>
    ''' Shared, so it stays readable after the dialog closes; recreated on every OK click and filled
    ''' only in the path without a Kolonne.
    ''' </summary>
    Public Shared _RegisterFehlzeitenMitarbeiterList As List(Of RegisterFehlzeitenMitarbeiter)
    ''' <summary>
    ''' One conflicting period row of one checked employee, as collected by the OK handler.
    ''' </summary>
    Public Class RegisterFehlzeitenMitarbeiter
        Private _PrjNr As String
        Public Property PrjNr() As String
            Get
                Return _PrjNr
            End Get
            Set(ByVal value As String)
                If value <> _PrjNr Then _PrjNr = value
            End Set
        End Property
        Private _Reparatur As Boolean
        Public Property Reparatur() As Boolean
            Get
                Return _Reparatur
            End Get
            Set(ByVal value As Boolean)
                If value <> _Reparatur Then _Reparatur = value
            End Set
        End Property
        Private _Nummer As String
        Public Property Nummer() As String
            Get
                Return _Nummer
            End Get
            Set(ByVal value As String)
                If value <> _Nummer Then _Nummer = value
            End Set
        End Property
        Private _Datum As Date
        Public Property Datum() As Date
            Get
                Return _Datum
            End Get
            Set(ByVal value As Date)
                _Datum = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Must be set before the window loads, because InitControls reads it; when True it hides the
    ''' staffing display, disables the Kolonne panel, lifts the maximum check in row clicks and
    ''' makes OK recompute MitarbeiterAnzahl and Aufwand.
    ''' </summary>
    Private _IsArbAuf As Boolean
    Public Property IsArbAuf() As Boolean
        Get
            Return _IsArbAuf
        End Get
        Set(ByVal value As Boolean)
            _IsArbAuf = value
        End Set
    End Property

    ''' <summary>
    ''' InitControls sets this to True; only a completed OK click resets it to False.
    ''' </summary>
    Private _Cancel As Boolean
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

    ''' <summary>
    ''' InitControls replaces it with the phase found by URL; if none is found, the value the caller
    ''' set is kept, and nearly every method dereferences it.
    ''' </summary>
    Private _BauphaseSelected As CommonPlanBZP.DataObjects.Bauphase
    Public Property BauphaseSelected() As CommonPlanBZP.DataObjects.Bauphase
        Get
            Return _BauphaseSelected
        End Get
        Set(ByVal value As CommonPlanBZP.DataObjects.Bauphase)
            _BauphaseSelected = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the result either from the chosen Kolonne's members or from the checked grid rows,
    ''' then stores it on the phase found by URL.
    ''' </summary>
    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
        Try
            _RegisterFehlzeitenMitarbeiterList = New List(Of RegisterFehlzeitenMitarbeiter)
            Dim strMitarb As String = ""
            Dim aKolonne As DataObjects.Kolonne
            Dim iCount As Integer = 0
            Dim strErrMsg As String = String.Empty
            ' SelectedItem is Nothing when no Kolonne was picked, which selects the grid-based
            ' branch below.
            aKolonne = DirectCast(radcboKolonne.SelectedItem, DataObjects.Kolonne)
            ' Rows for the phase's date range; each checked employee is looked up here by Nummer,
            ' and any match counts as a conflict.
            Dim dsFehlzeiten As System.Data.DataSet = BZPData.ProjektData.GetDataProjektdatenZeitraumFehlzeiten(_BauphaseSelected.Beginn, _BauphaseSelected.Ende)
            If IsNothing(aKolonne) = False Then
                For Each Mitarb As DataObjects.Mitarbeiter In aKolonne.Mitarbeiter
                    If Mitarb.Checked Then
                        Dim rowZuordnung() As System.Data.DataRow = dsFehlzeiten.Tables(0).Select("Nummer LIKE '" & Mitarb.Nummer & "'")
                        If rowZuordnung.Length = 0 Then
                            Dim dtBeginn As Date = BauphaseSelected.Beginn
                            Dim datBeginn As Date = dtBeginn.Date
                            ' Members whose DatumAustritt is on or before the phase start day are
                            ' skipped without a message, while the grid in InitControls only drops
                            ' exits strictly before that day.
                            If IsNothing(Mitarb.DatumAustritt) = False Then
                                If datBeginn >= Mitarb.DatumAustritt Then Continue For
                            End If
                            iCount += 1
                            strMitarb &= Mitarb.Nummer & ";"
                        Else
                            ' In the Kolonne path only the first conflict row per member is
                            ' reported, no RegisterFehlzeitenMitarbeiter entry is created and the
                            ' member is left out of strMitarb.
                            strErrMsg += rowZuordnung(0)("Name1") + " (" + rowZuordnung(0)("Bezeichnung") + ")" + vbNewLine
                        End If
                    End If

                Next

                ' The Kolonne path overwrites the phase's target count with the number of accepted
                ' members, then asks the main window to recalculate the project.
                _BauphaseSelected.MitarbeiterAnzahl = iCount
                _BauphaseSelected.KO_Index = aKolonne.KO_Index
                CType(My.MyWpfExtension.Application.MainWindow, Main).ReCalc(_BauphaseSelected.PrjNr, _BauphaseSelected.Reparatur)
            Else
                ' While "no assignment" is checked nothing is collected, so strMitarb stays empty
                ' and the phase ends up with an empty MitarbeiterNachkalk.
                If chkMitarbeiterzuordnung.IsChecked = False Then
                    Dim iIndex As Integer = 0
                    For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                        If Mitarb.Checked Then
                            Dim rowZuordnung() As System.Data.DataRow = dsFehlzeiten.Tables(0).Select("Nummer LIKE '" & Mitarb.Nummer & "'")
                            If rowZuordnung.Length = 0 Then
                                iCount += 1
                                strMitarb &= Mitarb.Nummer & ";"
                            Else
                                ' Unlike the Kolonne path, a conflicting employee is still added
                                ' to strMitarb after the loop, but not counted in iCount; each
                                ' conflict row is registered in the shared list.
                                For Each row As System.Data.DataRow In rowZuordnung
                                    Dim aFehlzeit As New RegisterFehlzeitenMitarbeiter
                                    aFehlzeit.PrjNr = _BauphaseSelected.PrjNr
                                    aFehlzeit.Reparatur = BauphaseSelected.Reparatur
                                    aFehlzeit.Nummer = row("Nummer").ToString
                                    aFehlzeit.Datum = CDate(row("Datum"))
                                    _RegisterFehlzeitenMitarbeiterList.Add(aFehlzeit)
                                    iIndex += 1
                                    ' iIndex runs across all employees and is raised before this
                                    ' check, so rows 1 to 9 are listed, the tenth adds only "und
                                    ' weitere..." and later rows add nothing; for example, 12
                                    ' conflict rows give 9 lines plus that note.
                                    Select Case iIndex
                                        Case 0 To 9
                                            strErrMsg += row("Name1") + " (" + row("Bezeichnung") + ") am: " + CDate(row("Datum")).ToString("dd.MM.yy") + vbNewLine
                                        Case 10
                                            strErrMsg &= "und weitere..."
                                        Case Is > 10

                                    End Select
                                Next
                                strMitarb &= Mitarb.Nummer & ";"
                            End If
                        End If
                    Next
                End If
            End If
            ' The message box appears only when at least one conflict was found; the assignment
            ' still goes ahead.
            If strErrMsg.Length > 0 Then
                strErrMsg = "Folgende Mitarbeiter konnten der Bauphase nicht zugeordnet werden da innerhalb des Zeitraums bereits Standardprojekte zugeordnet wurden:" & vbNewLine & strErrMsg
                MessageBox.Show(strErrMsg, "Mitarbeiterzuordnung", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            ' Drops the trailing separator, e.g. "12;34;" becomes "12;34".
            If strMitarb.EndsWith(";") Then
                strMitarb = strMitarb.Substring(0, strMitarb.Length - 1)
            End If
            Dim aBauphase As CommonPlanBZP.DataObjects.Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) (fc.URL = _strURL))
            If IsNothing(aBauphase) = False Then
                aBauphase.MitarbeiterNachkalk = strMitarb
                ' Worked example: iCount 3 and Dauer 5 give MitarbeiterAnzahl 15 and Aufwand 75,
                ' so Dauer enters twice.
                If IsArbAuf Then
                    aBauphase.MitarbeiterAnzahl = iCount * aBauphase.Dauer
                    aBauphase.Aufwand = aBauphase.MitarbeiterAnzahl * aBauphase.Dauer
                End If
            End If
            ' Reached only without an exception; on error Cancel stays True and the window stays
            ' open.
            _Cancel = False
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The bar runs from minus the target count up to 0, and Value is checked rows minus target;
    ''' e.g. target 4 with 1 checked gives -3 and the text "Ordnen Sie noch 3 weitere Mitarbeiter
    ''' zu.".
    ''' </summary>
    Private Sub SetBesetzung()
        Try
            Dim iColOK As Integer = 0
            For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                If Mitarb.Checked Then iColOK += 1
            Next
            With radprgBesetzung
                .Minimum = 0 - _BauphaseSelected.MitarbeiterAnzahl
                .Maximum = 0
                .Value = 0 - _BauphaseSelected.MitarbeiterAnzahl + iColOK
            End With
            ' Equal to Minimum when no row counts toward the target, including target 0 with
            ' nothing checked; only the bar is hidden here, and the text keeps its current
            ' visibility.
            If radprgBesetzung.Value = radprgBesetzung.Minimum Then
                txbBesetzung.Text = "Sie haben der Bauphase: " & _BauphaseSelected.Bezeichnung & " keine Mitarbeiter zugeordnet."
                txbBesetzung.Foreground = New SolidColorBrush(Colors.Green)
                radprgBesetzung.Visibility = Windows.Visibility.Hidden
            Else
                If radprgBesetzung.Value < 0 Then
                    ' Picks the singular wording only for exactly one missing employee.
                    txbBesetzung.Text = "Ordnen Sie noch " + Math.Abs(radprgBesetzung.Value).ToString + IIf(Math.Abs(radprgBesetzung.Value) = 1, " weiteren", " weitere") + " Mitarbeiter zu."
                    txbBesetzung.Foreground = New SolidColorBrush(Colors.Red)
                Else
                    txbBesetzung.Text = "Bauphase ist vollständig mit Mitarbeitern besetzt."
                    txbBesetzung.Foreground = New SolidColorBrush(Colors.Green)
                End If
                ' Both visibilities are reapplied here because the branch above may have hidden
                ' the bar earlier.
                radprgBesetzung.Visibility = If(IsArbAuf, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
                txbBesetzung.Visibility = If(IsArbAuf, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Handler for a row checkbox; the sender's Tag carries that employee's Nummer.
    ''' </summary>
    Private Sub Event_chkMitarbeiter_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Clearing this box raises its Unchecked handler, which re-enables the grid.
            If chkMitarbeiterzuordnung.IsChecked Then chkMitarbeiterzuordnung.IsChecked = False
            Dim iColOK As Integer = 0
            For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                If Mitarb.Checked Then iColOK += 1
            Next
            If IsArbAuf = False Then
                ' Enforces the upper bound by unchecking the employee just clicked and rebinding,
                ' so the count falls back to the target.
                If iColOK > _BauphaseSelected.MitarbeiterAnzahl Then
                    Dim strNummer As String = CType(sender, System.Windows.Controls.CheckBox).Tag
                    For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                        If Mitarb.Nummer = strNummer Then
                            Mitarb.Checked = False
                            radgrdMitarbeiter.Rebind()
                            MessageBox.Show("Sie dürfen max. " & _BauphaseSelected.MitarbeiterAnzahl.ToString & " Mitarbeiter zuordnen.", "prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit For
                        End If
                    Next
                End If
            End If
            SetBesetzung()


        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_MitarbeiterZuordnung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub InitControls()
        Try
            ' Set first so that any close other than a completed OK click reports a cancel.
            Me._Cancel = True
            radprgBesetzung.Visibility = If(IsArbAuf, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
            txbBesetzung.Visibility = If(IsArbAuf, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
            txbInfoMitarbeiteranzahl.Visibility = If(IsArbAuf, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
            stpKolonnenZuordnung.IsEnabled = If(IsArbAuf, False, True)
            Dim aBauphase As CommonPlanBZP.DataObjects.Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) (f.URL = _strURL))
            If IsNothing(aBauphase) = False Then
                _BauphaseSelected = aBauphase
            End If
            Dim lMitarb As New List(Of DataObjects.Mitarbeiter)
            ' Throws if no phase was found and none was preset; the catch below then shows the
            ' error and the grid stays empty.
            Dim dtBeginn As Date = BauphaseSelected.Beginn
            Dim datBeginn As Date = dtBeginn.Date
            For Each Mitarb As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                If IsNothing(Mitarb.DatumAustritt) = False Then
                    ' Employees whose exit date lies strictly before the phase start day are left
                    ' out of the grid.
                    If datBeginn > Mitarb.DatumAustritt Then Continue For
                End If
                ' The grid works on the added clones; the period texts below are written onto
                ' these list entries.
                lMitarb.Add(Mitarb.Clone)
            Next
            Dim dsFehlzeiten As System.Data.DataSet = BZPData.ProjektData.GetDataProjektdatenZeitraumFehlzeiten(_BauphaseSelected.Beginn, _BauphaseSelected.Ende)
            If dsFehlzeiten.Tables(0).Rows.Count > 0 Then
                For Each row As System.Data.DataRow In dsFehlzeiten.Tables(0).Rows
                    Dim strNummer As String = row("Nummer")
                    Dim strName As String = row("Name1")
                    Dim strLeistung As String = row("Bezeichnung")
                    Dim datDatum As Date = CDate(row("Datum"))
                    ' Rows for employees not in the grid are ignored, and several rows for one
                    ' employee are joined on separate lines in ZusatzInfo.
                    Dim aMitarb As DataObjects.Mitarbeiter = lMitarb.Find(Function(f) f.Nummer = strNummer)
                    If IsNothing(aMitarb) = False Then
                        If String.IsNullOrEmpty(aMitarb.ZusatzInfo) = False Then aMitarb.ZusatzInfo += vbNewLine
                        aMitarb.ZusatzInfo += strLeistung & " (" & datDatum.ToString("dd.MM.yy") & ")"
                    End If
                Next
            End If
            radgrdMitarbeiter.ItemsSource = lMitarb
            radcboKolonne.ItemsSource = AppSettings.Kolonnen
            txbInfoBauphase.Text = "Bauphase: " & If(IsNothing(_BauphaseSelected) = False, _BauphaseSelected.Bezeichnung, "-")
            txbInfoMitarbeiteranzahl.Text = "Anzahl Mitarbeiter (rechnerisch): " & If(IsNothing(_BauphaseSelected) = False, _BauphaseSelected.MitarbeiterAnzahl.ToString, "-")
            ' Checks are applied before SetBesetzung so the staffing display reflects the
            ' pre-selection.
            SetMitarbeiterSelected()
            SetBesetzung()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Normalises MitarbeiterNachkalk to at most MitarbeiterAnzahl entries, then sets the grid
    ''' checks from _MitarbListSelected.
    ''' </summary>
    Private Sub SetMitarbeiterSelected()
        Try
            ' A missing value becomes one "9999" placeholder per target slot, e.g. target 3 gives
            ' "9999;9999;9999".
            If IsNothing(_BauphaseSelected.MitarbeiterNachkalk) Then
                _BauphaseSelected.MitarbeiterNachkalk = ""
                For i As Integer = 1 To _BauphaseSelected.MitarbeiterAnzahl
                    _BauphaseSelected.MitarbeiterNachkalk += "9999;"
                Next
                If _BauphaseSelected.MitarbeiterNachkalk.EndsWith(";") Then
                    _BauphaseSelected.MitarbeiterNachkalk = _BauphaseSelected.MitarbeiterNachkalk.Substring(0, _BauphaseSelected.MitarbeiterNachkalk.Length - 1)
                End If
            End If
            Dim iAnzahl As String() = _BauphaseSelected.MitarbeiterNachkalk.Split(";")
            ' Too many entries are cut to the target count, e.g. "1;2;3;4" with target 2 becomes
            ' "1;2".
            If iAnzahl.Length > _BauphaseSelected.MitarbeiterAnzahl Then
                _BauphaseSelected.MitarbeiterNachkalk = ""
                For i As Integer = 1 To _BauphaseSelected.MitarbeiterAnzahl
                    _BauphaseSelected.MitarbeiterNachkalk += iAnzahl(i - 1) & ";"
                Next
                If _BauphaseSelected.MitarbeiterNachkalk.EndsWith(";") Then
                    _BauphaseSelected.MitarbeiterNachkalk = _BauphaseSelected.MitarbeiterNachkalk.Substring(0, _BauphaseSelected.MitarbeiterNachkalk.Length - 1)
                End If
                iAnzahl = _BauphaseSelected.MitarbeiterNachkalk.Split(";")
            End If

            Dim iAnzCheck As Integer = 0
            ' Every row is first unchecked, so only employees whose Nummer appears in the
            ' pre-selection end up checked.
            For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                Mitarb.Checked = False
                Dim aMitarb As DataObjects.Mitarbeiter = _MitarbListSelected.Find(Function(f) (f.Nummer = Mitarb.Nummer))
                If IsNothing(aMitarb) = False Then
                    iAnzCheck += 1
                    Mitarb.Checked = True
                End If
            Next
            ' Rebind makes the grid show the changed Checked values.
            radgrdMitarbeiter.Rebind()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Only stores the arguments; the controls are filled when the window has loaded.
    ''' </summary>
    Public Sub New(ByVal pstrURL As String, ByVal pMitarbListSelected As List(Of DataObjects.Mitarbeiter))
        InitializeComponent()
        _strURL = pstrURL
        _MitarbListSelected = pMitarbListSelected
    End Sub

    ''' <summary>
    ''' Handles both Checked and Unchecked; checking disables the grid, and if rows are checked it
    ''' first asks whether to clear them.
    ''' </summary>
    Private Sub chkMitarbeiterzuordnung_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkMitarbeiterzuordnung.Unchecked, chkMitarbeiterzuordnung.Checked
        Try
            If chkMitarbeiterzuordnung.IsChecked Then
                Dim iCountMarkierteMitarbeiter As Integer = 0
                For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                    If Mitarb.Checked Then iCountMarkierteMitarbeiter += 1
                Next
                If iCountMarkierteMitarbeiter > 0 Then
                    If MessageBox.Show("Der Bauphase sind aktuell " & iCountMarkierteMitarbeiter.ToString & " Mitarbeiter zugeordnet." & vbNewLine & "Wollen Sie die Auswahl aufheben?", "Mitarbeiterauswahl löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                        For Each Mitarb As DataObjects.Mitarbeiter In radgrdMitarbeiter.ItemsSource
                            Mitarb.Checked = False
                        Next
                        radgrdMitarbeiter.Rebind()
                        radgrdMitarbeiter.IsEnabled = False
                        SetBesetzung()
                    Else
                        ' Answering No resets the box, which raises this handler again through the
                        ' Unchecked branch and re-enables the grid.
                        e.Handled = True
                        chkMitarbeiterzuordnung.IsChecked = False
                    End If
                Else
                    radgrdMitarbeiter.IsEnabled = False

                End If
            Else
                radgrdMitarbeiter.IsEnabled = True
            End If


        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Picking a Kolonne clears any manual selection and checks "no assignment", whose handler
    ''' finds no checked rows and disables the grid without asking.
    ''' </summary>
    Private Sub Event_radcboKolonne_DropDownClosed(sender As Object, e As EventArgs) Handles radcboKolonne.DropDownClosed
        Try
            Dim aCheckedMitarb As List(Of DataObjects.Mitarbeiter) = DirectCast(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.Mitarbeiter)).FindAll(Function(fc) fc.Checked = True)
            If IsNothing(aCheckedMitarb) = False Then
                If aCheckedMitarb.Count > 0 Then
                    DirectCast(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.Mitarbeiter)).ForEach(Sub(s) s.Checked = False)
                    radgrdMitarbeiter.Rebind()
                    chkMitarbeiterzuordnung.IsChecked = True
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


End Class
