' Lets the user choose which wage types (Lohnart) serve as the standard, pause, travel-time and
' bad-weather types for the ZeitApp, and create new ones. Once the window has rendered,
' InitControls loads the web server list and the VelveLor list. It closes the window unless the
' two lists agree, then binds all four combo boxes to the web server list and preselects entries.
' The new buttons open a LohnartNeu dialog proposing the number above the highest existing one,
' reject numbers already in either list, create the entry through SynchroData and reload both
' lists. OK runs BenutzerEingabenValidieren, writes the four assignments through SynchroData, logs
' them with Protokoll and refreshes AppSettings.LohnartenStamm.
Option Strict On

Imports Common.VB.Dialogs
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Documents
Imports Telerik.Windows.Aggregates
Imports Telerik.Windows.Controls.GridView
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports SynchroData
Imports Calvario.AbgleichLauncher
Imports System.Management

''' <summary>
''' Window whose state is the two loaded lists and the last chosen type; every handler works on the
''' lists that InitControls or the last successful creation loaded.
''' </summary>
Public Class LohnartenStandard
    ''' <summary>
    ''' Type of the entry being created, as a LohnArtTyp value; the new buttons set it through its
    ''' backing field _LohnartSelected and it is passed to SynchroData as the new entry's type. It
    ''' keeps its last value after the dialog closes.
    ''' </summary>
    Public Property LohnartSelected As Integer
    ''' <summary>
    ''' Entries on the web server; this list is the ItemsSource of all four combo boxes and the
    ''' source of the proposed next number. A reload replaces it with the result of a fresh call.
    ''' </summary>
    Public Property LohnartenWebServer As List(Of DataObjects.Lohnart)
    ''' <summary>
    ''' Entries loaded through GetDataLohnarten(0); used only to check agreement with the web server
    ''' list and to reject duplicate numbers.
    ''' </summary>
    Public Property LohnartenVelveLor As List(Of DataObjects.Lohnart)

#Region "Private Enumerations"
    ''' <summary>
    ''' These numeric codes are compared with Lohnart.LohnartTyp for preselection and passed to
    ''' SynchroData when creating and assigning, so changing a value changes which stored entries
    ''' match.
    ''' </summary>
    Private Enum LohnArtTyp
        Standard = 1
        Pause = 2
        Schlechtwetter = 3
        Fahrzeit = 4
        Überstunden = 5
        Zusatz = 6
    End Enum
#End Region

#Region "Fenster Ereignisse"
    ''' <summary>
    ''' Initialisation waits for ContentRendered, so the window is already visible when InitControls
    ''' shows a message and closes it.
    ''' </summary>
    Private Sub Event_LohnartenStandard_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
        Try
            Me.InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Button Ereignisse"
    ''' <summary>
    ''' One handler for all four new buttons; the sender decides the type, the dialog title, the
    ''' default description and which combo box gets the new entry selected.
    ''' </summary>
    Private Sub Event_radbtnLohnartNeu_Click(sender As Object, e As RoutedEventArgs) Handles radbtnLohnartStdNeu.Click, radbtnLohanrtPauseNeu.Click, radbtnLohnartFahrzeitNeu.Click, radbtnLohnartSchlechtwetterNeu.Click
        Try
            Dim LohnArtTypStr As String = String.Empty
            ' Select Case True runs the first branch whose sender test holds, mapping each button
            ' to its LohnArtTyp.
            Select Case True
                Case sender Is Me.radbtnLohnartStdNeu
                    _LohnartSelected = LohnArtTyp.Standard
                    LohnArtTypStr = "Standardlohnart"
                Case sender Is Me.radbtnLohanrtPauseNeu
                    _LohnartSelected = LohnArtTyp.Pause
                    LohnArtTypStr = "Pause"
                Case sender Is Me.radbtnLohnartFahrzeitNeu
                    _LohnartSelected = LohnArtTyp.Fahrzeit
                    LohnArtTypStr = "Fahrzeit"
                Case sender Is Me.radbtnLohnartSchlechtwetterNeu
                    _LohnartSelected = LohnArtTyp.Schlechtwetter
                    LohnArtTypStr = "Schlechtwetter"
            End Select

            ' The proposed number is one above the largest numeric Nummer in the pause combo's
            ' list, which InitControls bound to the web server list. Entries whose Nummer does not
            ' parse as an integer are skipped: 0012, 0040 and A7 give 40, so the dialog proposes
            ' 0041, and an empty list proposes 0001.
            Dim arrExistedLohnarten As List(Of Lohnart) = CType(Me.radcboLohnartPause.ItemsSource, List(Of Lohnart))
            Dim LohnNummerExt As Integer = 0
            For Each arrLohnart As Lohnart In arrExistedLohnarten
                Dim NummerInt As Integer = 0
                If Integer.TryParse(arrLohnart.Nummer.ToString, NummerInt) Then
                    If NummerInt > LohnNummerExt Then
                        LohnNummerExt = NummerInt
                    End If
                End If
            Next

            Dim lohnartNeu = New LohnartNeu
            With lohnartNeu
                .WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
                .Title = "Lohnart: " & LohnArtTypStr
                ' The 0000 format pads to at least four digits, so 41 shows as 0041 while 12345
                ' stays 12345.
                .txtNummer.Text = (LohnNummerExt + 1).ToString("0000")
                .txtBezeichnung.Text = LohnArtTypStr
                .txtBezeichnung.Focus()
                .ShowDialog()
            End With

            ' Cancel is read from the dialog after ShowDialog returns; the entered values are
            ' trimmed before the duplicate check and the creation.
            If Not lohnartNeu.Cancel Then
                Dim LohnartNummer As String = lohnartNeu.txtNummer.Text.Trim()
                Dim LohnartBezeichnung As String = lohnartNeu.txtBezeichnung.Text.Trim()

                Dim Success As Boolean = False
                ' The number must be absent from both lists. The VelveLor list is checked first,
                ' so a number present in both reports only the VelveLor message. Matching is
                ' string equality on the trimmed text, so 41 and 0041 count as different numbers.
                If IsNothing(_LohnartenVelveLor.Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)) Then
                    If IsNothing(_LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)) Then
                        Success = True
                    Else
                        MessageBox.Show(String.Format("Lohnart mit der Nummer: {0} liegt bereits auf dem Webrserver vor.", LohnartNummer), "prüfe Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                Else
                    MessageBox.Show(String.Format("Lohnart mit der Nummer: {0} liegt bereits in VelveLor vor.", LohnartNummer), "prüfe Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

                If Success Then
                    ' IsDefault and Pause are derived from the chosen type; for a Fahrzeit or
                    ' Schlechtwetter entry both are False and only LohnartSelected carries the
                    ' type.
                    Dim IsDefault As Boolean = (_LohnartSelected = LohnArtTyp.Standard)
                    Dim Pause As Boolean = (_LohnartSelected = LohnArtTyp.Pause)

                    ' Success is reported by the returned Boolean; on False the lists and combos
                    ' stay as they were and a failure message is shown.
                    If SynchroData.SetDataLohnartenVelveLorWebserverNeu(LohnartNummer, lohnartNeu.txtBezeichnung.Text.Trim(), Pause, Me.LohnartSelected, IsDefault) Then
                        ' Both lists are reloaded after creating, so later duplicate checks and
                        ' all combo boxes see the new entry.
                        Me._LohnartenWebServer = SynchroData.GetDataLohnartenWebServer()
                        Me._LohnartenVelveLor = SynchroData.GetDataLohnarten(0)

                        ' Each combo is rebound to the new list and its previous choice is looked
                        ' up again by Nummer, so a selection survives whether or not the reloaded
                        ' list holds the same objects. If the old number is gone, Find returns
                        ' Nothing and the selection is cleared.
                        For Each cbo In {Me.radcboLohnartStandard, Me.radcboLohnartPause, Me.radcboLohnartFahrzeit, Me.radcboLohnartSchlechtwetter}
                            Dim altLohnart As Lohnart = CType(cbo.SelectedItem, Lohnart)
                            cbo.ItemsSource = Me._LohnartenWebServer
                            If Not IsNothing(altLohnart) Then
                                cbo.SelectedItem = Me._LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.Nummer = altLohnart.Nummer)
                            End If
                        Next

                        ' The branch for the clicked button logs the creation and selects the new
                        ' entry in that button's combo box; the Standard log line omits the number
                        ' that the other three include.
                        Select Case True
                            Case sender Is Me.radbtnLohnartStdNeu
                                Protokoll.WriteProtokoll("============================================================================================================================================" & vbCrLf & DateTime.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbCrLf & "Aktion: neue Lohnart: " & LohnartBezeichnung & " für Standardlohn angelegt.")
                                Me.radcboLohnartStandard.ItemsSource = Me._LohnartenWebServer
                                Dim selLohnart As Lohnart = CType(Me.radcboLohnartStandard.ItemsSource, List(Of Lohnart)).Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)
                                If Not IsNothing(selLohnart) Then
                                    Me.radcboLohnartStandard.SelectedItem = selLohnart
                                End If

                            Case sender Is Me.radbtnLohanrtPauseNeu
                                Protokoll.WriteProtokoll("============================================================================================================================================" & vbCrLf & DateTime.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbCrLf & "Aktion: neue Lohnart: " & LohnartBezeichnung & " (" & LohnartNummer & ") für Lohnart: Pause angelegt.")
                                Me.radcboLohnartPause.ItemsSource = Me._LohnartenWebServer
                                Dim selLohnart As Lohnart = CType(Me.radcboLohnartPause.ItemsSource, List(Of Lohnart)).Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)
                                If Not IsNothing(selLohnart) Then
                                    Me.radcboLohnartPause.SelectedItem = selLohnart
                                End If

                            Case sender Is Me.radbtnLohnartFahrzeitNeu
                                Protokoll.WriteProtokoll("============================================================================================================================================" & vbCrLf & DateTime.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbCrLf & "Aktion: neue Lohnart: " & LohnartBezeichnung & " (" & LohnartNummer & ") für Lohnart: Fahrzeit angelegt.")
                                Me.radcboLohnartFahrzeit.ItemsSource = Me._LohnartenWebServer
                                Dim selLohnart As Lohnart = CType(Me.radcboLohnartFahrzeit.ItemsSource, List(Of Lohnart)).Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)
                                If Not IsNothing(selLohnart) Then
                                    Me.radcboLohnartFahrzeit.SelectedItem = selLohnart
                                End If

                            Case sender Is Me.radbtnLohnartSchlechtwetterNeu
                                Protokoll.WriteProtokoll("============================================================================================================================================" & vbCrLf & DateTime.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbCrLf & "Aktion: neue Lohnart: " & LohnartBezeichnung & " (" & LohnartNummer & ") für Lohnart: Schlechtwetter angelegt.")
                                Me.radcboLohnartSchlechtwetter.ItemsSource = Me._LohnartenWebServer
                                Dim selLohnart As Lohnart = CType(Me.radcboLohnartSchlechtwetter.ItemsSource, List(Of Lohnart)).Find(Function(fc As DataObjects.Lohnart) fc.Nummer = LohnartNummer)
                                If Not IsNothing(selLohnart) Then
                                    Me.radcboLohnartSchlechtwetter.SelectedItem = selLohnart
                                End If
                        End Select
                    Else
                        MessageBox.Show(String.Format("Anlegen der neuen Lohnart ist fehlgeschlagen."), "neue Lohnart...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            End If

            lohnartNeu = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK validates, saves and closes; Abbrechen only closes. When validation fails, the errors are
    ''' shown with a single OK button and the handler returns, leaving the window open for
    ''' corrections.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                Dim prefstrMessage As String = ""
                Dim valid As Boolean = Me.BenutzerEingabenValidieren(prefstrMessage)
                If Not String.IsNullOrEmpty(prefstrMessage) Then
                    Dim tmpMsg As String = ""
                    If valid Then
                        tmpMsg = "Hinweis:" & vbCrLf
                    Else
                        tmpMsg = "Die Lohnarten-Zuordnung konnte nicht gespeichert werden." & vbCrLf & "Bitte beheben Sie erst die folgenden Fehleingaben:" & vbCrLf & vbCrLf
                    End If

                    ' Returns unless the box returned OK and valid is True, so a non-empty message
                    ' with valid False always ends the handler before anything is saved.
                    If MessageBox.Show(tmpMsg & prefstrMessage, "Beispielsoft App-Synchro-Tool - Lohnarten-Zuordnung", If(valid, MessageBoxButton.OKCancel, MessageBoxButton.OK), If(valid, MessageBoxImage.Information, MessageBoxImage.Exclamation)) <> MessageBoxResult.OK Or Not valid Then
                        Exit Sub
                    End If
                End If

                Dim tmpLohnart As Lohnart
                Dim strAction As String
                ' strAction collects one line per saved assignment and is written to the log once,
                ' after all saves.
                strAction = "============================================================================================================================================" & vbCrLf & DateTime.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbCrLf & "Aktion: Lohnarten für ZeitApp definieren." & vbCrLf

                ' Each assignment is saved as soon as it is read, in the order Standard, Pause,
                ' Fahrzeit, Schlechtwetter. If a call throws, the catch shows the error, earlier
                ' assignments stay saved, nothing is logged and the window stays open.
                If Not IsNothing(Me.radcboLohnartStandard.SelectedItem) Then
                    tmpLohnart = CType(Me.radcboLohnartStandard.SelectedItem, Lohnart)
                    Dim selLohnart As Lohnart = Me._LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.IsDefault)
                    ' The standard entry is set by number through SetLohnartDefault rather than
                    ' through SetLohnartStandard with a type.
                    SynchroData.SetLohnartDefault(tmpLohnart.Nummer)
                    strAction = strAction & "Lohnart: " & tmpLohnart.Bezeichnung & " => Standardlohnart für ZeitApp." & vbCrLf
                End If

                If Not IsNothing(Me.radcboLohnartPause.SelectedItem) Then
                    tmpLohnart = CType(Me.radcboLohnartPause.SelectedItem, Lohnart)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Pause, True)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Pause, False)
                    strAction = strAction & "Lohnart: " & tmpLohnart.Bezeichnung & " => Lohnart zur Verrechnung von Pausen." & vbCrLf
                End If

                If Not IsNothing(Me.radcboLohnartFahrzeit.SelectedItem) Then
                    tmpLohnart = CType(Me.radcboLohnartFahrzeit.SelectedItem, Lohnart)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Fahrzeit, True)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Fahrzeit, False)
                    strAction = strAction & "Lohnart: " & tmpLohnart.Bezeichnung & " => Lohnart zur Verrechnung von Fahrzeiten." & vbCrLf
                End If

                If Not IsNothing(Me.radcboLohnartSchlechtwetter.SelectedItem) Then
                    tmpLohnart = CType(Me.radcboLohnartSchlechtwetter.SelectedItem, Lohnart)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Schlechtwetter, True)
                    SynchroData.SetLohnartStandard(tmpLohnart.Nummer, LohnArtTyp.Schlechtwetter, False)
                    strAction = strAction & "Lohnart: " & tmpLohnart.Bezeichnung & " => Lohnart zur Verrechnung von Schlechtwetter." & vbCrLf
                End If

                Protokoll.WriteProtokoll(strAction)

                ' LohnartenStamm is reloaded from GetDataLohnarten(0) after the saves, so readers
                ' of AppSettings get the list as it stands after this dialog.
                AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten(0)
            End If

            ' Reached after a completed save and for Abbrechen; an early Exit Sub or an exception
            ' skips it.
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Functions & Subs"
    ''' <summary>
    ''' Loads both lists and refuses to continue when the web server holds fewer than two entries or
    ''' the lists differ; each refusal shows a message and closes the window. Exceptions are shown
    ''' and leave the window open with whatever was bound so far.
    ''' </summary>
    Private Sub InitControls()
        Try
            _LohnartenWebServer = SynchroData.GetDataLohnartenWebServer()
            _LohnartenVelveLor = SynchroData.GetDataLohnarten(0)

            If Me.LohnartenWebServer.Count < 2 Then
                MessageBox.Show("Sie haben noch keine Lohnarten an den Webserver übertragen.", "prüfe Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Me.Close()
                Exit Sub
            End If

            ' Both lists are sorted by Nummer as strings and compared position by position, so
            ' they must hold the same numbers in the same order; a different count is a mismatch
            ' without the loop. isCountDifferent is also set when Nummer, Bezeichnung, IsDefault
            ' or LohnartTyp differ at any index: 0010, 0020 against 0010, 0021 differs at index 1
            ' and closes the window.
            Dim arrVelveLorLohnart As List(Of DataObjects.Lohnart) = (From la As DataObjects.Lohnart In _LohnartenWebServer Order By la.Nummer).ToList()
            Dim arrWebserverLohnart As List(Of DataObjects.Lohnart) = (From la As DataObjects.Lohnart In _LohnartenVelveLor Order By la.Nummer).ToList()
            Dim isCountDifferent As Boolean = CBool(arrVelveLorLohnart.Count <> arrWebserverLohnart.Count)

            If Not isCountDifferent Then
                For i As Integer = 0 To arrVelveLorLohnart.Count - 1
                    If Not String.Equals(arrVelveLorLohnart(i).Nummer, arrWebserverLohnart(i).Nummer) Then
                        isCountDifferent = True
                    End If
                    If Not String.Equals(arrVelveLorLohnart(i).Bezeichnung, arrWebserverLohnart(i).Bezeichnung) Then
                        isCountDifferent = True
                    End If
                    If arrVelveLorLohnart(i).IsDefault <> arrWebserverLohnart(i).IsDefault Then
                        isCountDifferent = True
                    End If
                    If arrVelveLorLohnart(i).LohnartTyp <> arrWebserverLohnart(i).LohnartTyp Then
                        isCountDifferent = True
                    End If
                    If isCountDifferent Then
                        Exit For
                    End If
                Next
            End If

            If isCountDifferent Then
                MessageBox.Show("Die Lohnarten der ZeitApp stimmen nicht mit den Lohnarten in der Datenbank überein." & vbCrLf & vbCrLf & "Bitte rufen Sie die Funktion 'Mitarbeiter und Lohnarten an ZeitApp übertragen' auf, um die Lohnarten aus der Datenbank erneut an die ZeitApp zu übertragen.", "prüfe Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Me.Close()
                Exit Sub
            End If

            ' All four combos share one list instance, so each offers every entry and the same
            ' entry can be chosen in several; BenutzerEingabenValidieren rejects that on OK.
            Me.radcboLohnartStandard.ItemsSource = Me._LohnartenWebServer
            Me.radcboLohnartPause.ItemsSource = Me._LohnartenWebServer
            Me.radcboLohnartFahrzeit.ItemsSource = Me._LohnartenWebServer
            Me.radcboLohnartSchlechtwetter.ItemsSource = Me._LohnartenWebServer

            'Preselect
            Dim selLohnart As Lohnart
            ' Standard is preselected by IsDefault, the other three by LohnartTyp; a combo without
            ' a match stays empty and fails validation until the user chooses.
            selLohnart = Me.LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.IsDefault)
            If Not IsNothing(selLohnart) Then
                Me.radcboLohnartStandard.SelectedItem = selLohnart
            End If

            ' Find takes the first match, so if a type occurs more than once, the earliest in the
            ' list is preselected.
            selLohnart = Me.LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.LohnartTyp = LohnArtTyp.Pause)
            If Not IsNothing(selLohnart) Then
                Me.radcboLohnartPause.SelectedItem = selLohnart
            End If

            selLohnart = Me.LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.LohnartTyp = LohnArtTyp.Fahrzeit)
            If Not IsNothing(selLohnart) Then
                Me.radcboLohnartFahrzeit.SelectedItem = selLohnart
            End If

            selLohnart = Me.LohnartenWebServer.Find(Function(fc As DataObjects.Lohnart) fc.LohnartTyp = LohnArtTyp.Schlechtwetter)
            If Not IsNothing(selLohnart) Then
                Me.radcboLohnartSchlechtwetter.SelectedItem = selLohnart
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds prefstrMsg with one line per missing choice and one for a repeated number, and
    ''' returns True only when the message stays empty.
    ''' </summary>
    Private Function BenutzerEingabenValidieren(ByRef prefstrMsg As String) As Boolean
        Dim valid As Boolean = False
        prefstrMsg = ""
        Try
            ' Holds only the filled combos' entries, so the duplicate check compares exactly what
            ' was chosen.
            Dim SelectedLohnart As New List(Of Lohnart)
            If Not IsNothing(Me.radcboLohnartStandard.SelectedItem) Then
                SelectedLohnart.Add(CType(Me.radcboLohnartStandard.SelectedItem, Lohnart))
            Else
                prefstrMsg = prefstrMsg & "Standard-Lohnart nicht ausgewählt." & vbCrLf
            End If

            If Not IsNothing(Me.radcboLohnartPause.SelectedItem) Then
                SelectedLohnart.Add(CType(Me.radcboLohnartPause.SelectedItem, Lohnart))
            Else
                prefstrMsg = prefstrMsg & "Pausen-Lohnart nicht ausgewählt." & vbCrLf
            End If

            If Not IsNothing(Me.radcboLohnartFahrzeit.SelectedItem) Then
                SelectedLohnart.Add(CType(Me.radcboLohnartFahrzeit.SelectedItem, Lohnart))
            Else
                prefstrMsg = prefstrMsg & "Fahrzeiten-Lohnart nicht ausgewählt." & vbCrLf
            End If

            If Not IsNothing(Me.radcboLohnartSchlechtwetter.SelectedItem) Then
                SelectedLohnart.Add(CType(Me.radcboLohnartSchlechtwetter.SelectedItem, Lohnart))
            Else
                prefstrMsg = prefstrMsg & "Schlechtwetter-Lohnart nicht ausgewählt." & vbCrLf
            End If

            ' The duplicate check runs only when all four are chosen, since a missing choice is
            ' already an error. Duplicates are the total minus the distinct numbers: 0010, 0020,
            ' 0010, 0030 gives 4 − 3 = 1, so the message is added. Comparison is by Nummer, not by
            ' object.
            If SelectedLohnart.Count >= 4 Then
                'Check for duplicates
                Dim sellohnnummern As List(Of String) = (From la As Lohnart In SelectedLohnart Select la.Nummer).ToList()
                Dim duplicates As Integer = sellohnnummern.Count - (From str As String In sellohnnummern Select str).Distinct().Count()
                If duplicates > 0 Then
                    prefstrMsg = prefstrMsg & "Die gleiche Lohnart wurde mehrfach ausgewählt." & vbCrLf
                End If
            End If

            valid = String.IsNullOrEmpty(prefstrMsg)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        ' valid starts False and is set only after every check, so when the catch shows an
        ' exception the result is False and prefstrMsg holds whatever was added before it.
        Return valid
    End Function
#End Region
End Class
