' WPF dialog that edits one call-list entry (Anrufliste) in place. Assigning the Anrufliste
' property fills the controls from the entry, the staff list and the stored reminder. OK runs
' CheckTätigkeit, writes title, note, date and staff member back into that same object, sets
' Cancel to False and closes. Cancel only closes. The caller sets Anrufliste before showing the
' window and reads Cancel afterwards to learn whether the edits were taken.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

Public Class AnruflisteDetail

    ''' <summary>
    ''' Zu bearbeitender Anruflistentintrag
    ''' </summary>
    ''' <remarks></remarks>
    Private _Anrufliste As Anrufliste

    ''' <summary>
    ''' The setter calls SetProperties at once, so the controls are filled at assignment time. If
    ''' Nothing is assigned, the resulting exception is caught in SetProperties and shown as an
    ''' error box.
    ''' </summary>
    Public Property Anrufliste As Anrufliste
        Get
            Return _Anrufliste
        End Get
        Set(ByVal value As Anrufliste)
            _Anrufliste = value
            SetProperties()

        End Set
    End Property

    ''' <summary>
    ''' Kennzeichnung, ob Fenster geschlossen wurde ohne Übernahme (true), mit Übernahme wert = false
    ''' </summary>
    ''' <remarks></remarks>
    Private _Cancel As Boolean = True

    ''' <summary>
    ''' Defaults to True and only the OK branch sets it to False, so closing the window any other
    ''' way also reports a cancel.
    ''' </summary>
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property


    ''' <summary>
    ''' InitControls has an empty body, so loading currently does nothing beyond error reporting.
    ''' </summary>
    Private Sub Evt_Anrufliste_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            'Steuer-Elemente initialisieren
            Call InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both Checked and Unchecked. IsChecked is a nullable Boolean, so the
    ''' picker is enabled only when it is exactly True.
    ''' </summary>
    Private Sub Evt_chkWiedervorlage_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles chkWiedervorlage.Checked, chkWiedervorlage.Unchecked
        Try
            raddtpWiedervorlage.IsEnabled = chkWiedervorlage.IsChecked = True

            ' Unchecking clears the reminder date so that no stale date stays selected.
            If chkWiedervorlage.IsChecked = False AndAlso Not IsNothing(raddtpWiedervorlage.SelectedDate) Then
                raddtpWiedervorlage.SelectedDate = Nothing
            End If
            'neues Folge-Datum vorschlagen!
            If chkWiedervorlage.IsChecked = True AndAlso IsNothing(raddtpWiedervorlage.SelectedDate) Then
                ' The suggestion counts from the entry date, or from now if no entry date is set.
                Dim newDate As Date = If(raddtpDatum.SelectedDate, Date.Now)

                'Vorschlag +2 Tage; bei WE-Tag entsprechend verschieben
                newDate = DateAdd(DateInterval.Day, 2, newDate)
                ' Weekday uses Sunday as the first day, so 7 is Saturday and 1 is Sunday. For
                ' example, Thursday plus 2 gives Saturday, plus 2 more gives Monday. Friday plus 2
                ' gives Sunday, plus 1 gives Monday. Wednesday plus 2 stays Friday.
                If Weekday(newDate) = 7 Then
                    newDate = DateAdd(DateInterval.Day, 2, newDate)
                ElseIf Weekday(newDate) = 1 Then
                    newDate = DateAdd(DateInterval.Day, 1, newDate)
                End If

                raddtpWiedervorlage.SelectedDate = newDate
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnOKCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            ' Both buttons share this handler, so the sender tells OK from Abbrechen.
            If sender Is radbtnOK Then
                ' A failed check leaves the window open and Cancel unchanged.
                If Not CheckTätigkeit() Then
                    Exit Sub
                End If

                _Anrufliste.Notiz = txtBeschreibung.Text.Trim
                _Anrufliste.Titel = txtBezeichnung.Text.Trim
                ' CheckTätigkeit has already rejected an empty date, so SelectedDate holds a value
                ' here.
                _Anrufliste.Datum = raddtpDatum.SelectedDate.Value
                _Anrufliste.Benutzer = radcboMitarbeiter.SelectedItem.ToString
                ' The staff number is looked up from the chosen display name.
                _Anrufliste.BenutzerNummer = WinArchivData.ProjektData.GetDataBenutzerNummer(_Anrufliste.Benutzer)

                ' wenn wir hier angelangt sind, dann wurden die Daten korrekt erfasst und OK gedrückt
                _Cancel = False

            Else
                ' wenn wir hier angelangt sind, dann wurde Abbrechen gedrückt
                _Cancel = True
            End If

            ' The window closes in both branches. An exception thrown earlier skips this line and
            ' leaves the window open after the error box.
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Checks run in the order title, entry date, reminder date, description. The first failure
    ''' shows a hint, focuses that control and returns False. An exception also returns False.
    ''' </summary>
    Private Function CheckTätigkeit() As Boolean
        Try

            If txtBezeichnung.Text.Trim = String.Empty Then
                MessageBox.Show("Bitte geben Sie einen Bezeichnungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                txtBezeichnung.Focus()
                Return False
            End If

            If IsNothing(raddtpDatum.SelectedDate) Then
                MessageBox.Show("Bitte geben Sie das Erfassungsdatum ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                raddtpDatum.Focus()
                Return False
            End If

            If chkWiedervorlage.IsChecked = True AndAlso IsNothing(raddtpWiedervorlage.SelectedDate) Then
                MessageBox.Show("Bei aktivierter Wiedervorlage müssen Sie ein Wiedevorlagedatum definieren.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                raddtpWiedervorlage.Focus()
                Return False
            End If

            If txtBeschreibung.Text.Trim = String.Empty Then
                MessageBox.Show("Bitte geben Sie den Beschreibungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                txtBeschreibung.Focus()
                Return False
            End If

            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Controls initialisieren
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitControls()
        Try

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Bindung der Daten auf dem Formular
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetProperties()

        ' The project line prefers the repair number, then the project number, and shows "-" when
        ' both are empty.
        Try
            'Data-Bindings (Editfelder)

            txbProjekt.Text = If(Not String.IsNullOrEmpty(_Anrufliste.ReparaturNr), _Anrufliste.ReparaturNr, If(Not String.IsNullOrEmpty(_Anrufliste.ProjektNr), _Anrufliste.ProjektNr, "-"))
            ' The customer comes from the application settings, not from the entry.
            txbKunde.Text = AppSettings.Kunde.Name1 & " (" & AppSettings.Kunde.KundenNr & ")"

            ' Liste der Sachbearbeiter/-innen laden und in die Combo eintragen
            Dim l As List(Of String) = WinArchivData.ProjektData.GetDataBenutzer
            ' The combo is rebuilt on every assignment, in the same order as l, so an index in l
            ' matches the combo index.
            With radcboMitarbeiter
                .Items.Clear()
                For Each item As String In l
                    .Items.Add(item)
                Next

                ' Falls ein Sachbearbeiter in der Anrufliste eingetragen ist,
                ' diesen in der Liste suchen und vorauswählen
                If Not String.IsNullOrEmpty(_Anrufliste.Benutzer) Then

                    ' A staff member not in the list is appended and selected, so the stored value
                    ' is kept.
                    Dim idx As Integer = l.IndexOf(_Anrufliste.Benutzer)

                    ' Falls Sachbearbeiter nicht in der Liste enthalten
                    ' -> am Listenende eintragen

                    If idx < 0 Then
                        ' Benutzer ist nicht in Benutzerliste enthalten => wird jetzt am Listenende eingetragen
                        .Items.Add(_Anrufliste.Benutzer)
                        .SelectedIndex = .Items.Count - 1
                    Else
                        .SelectedIndex = idx
                    End If

                Else
                    .SelectedIndex = 0
                End If


                ' This runs after selection. It only applies when the list is empty and the entry
                ' has no staff member, because otherwise the stored name was already appended.
                If .Items.Count = 0 Then
                    ' falls keine Sachbearbeiter eingetragen, dann "Allgemein" einsetzen
                    .Items.Add("Allgemein")
                    .SelectedIndex = 0
                End If

            End With

            ' An empty title is prefilled with "Anruf".
            If String.IsNullOrEmpty(_Anrufliste.Titel) Then
                txtBezeichnung.Text = "Anruf"
            Else
                txtBezeichnung.Text = _Anrufliste.Titel
            End If

            raddtpDatum.SelectedDate = _Anrufliste.Datum

            'Wiedervorlage
            Dim errText As String = ""
            ' The reminder is read by the entry's GUID. Errors come back as text in errText rather
            ' than as an exception.
            Dim e As Erinnerung = WinArchivData.ProjektData.GetDataAnruflisteErinnerung(_Anrufliste.AnruflisteGUID, errText)
            If Not String.IsNullOrEmpty(errText) Then
                Dim mtitle = "Fehler beim Einlesen der Wiedervorlage-Daten:"
                CdMsgBox.ShowMsg(mtitle, "Fehlermeldung", mtitle & vbCrLf & vbCrLf & errText, "Details:",
                MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                ' Leaving here skips the reminder controls and the description, so txtBeschreibung
                ' is not filled.
                Exit Sub
            End If
            ' If there is no reminder, the Date? is empty, which unchecks the box and disables the
            ' picker.
            Dim wdate As Date? = If(IsNothing(e), New Date?, e.Datum)
            chkWiedervorlage.IsChecked = wdate.HasValue
            raddtpWiedervorlage.IsEnabled = wdate.HasValue
            ' Setting IsChecked above fires the checkbox handler, which may suggest a date.
            ' Assigning the stored date afterwards replaces that suggestion.
            raddtpWiedervorlage.SelectedDate = wdate

            txtBeschreibung.Text = _Anrufliste.Notiz


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
