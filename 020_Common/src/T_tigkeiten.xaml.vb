' Dialog for editing one activity (Tätigkeit) object in place. Assigning the Tätigkeit property
' fills the controls at once: users and categories come from ProjektData, and any stored reminder
' is looked up by the record number. OK runs CheckTätigkeit, rebuilds the title from the selected
' category's Tag plus the name text, and writes the fields back into the same object. Cancel stays
' True unless OK succeeds, so callers read it after the window closes. Checking Wiedervorlage
' proposes a weekday date two days after the activity date.
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports WinArchivData

''' <summary>
''' Interaktionslogik für Tätigkeiten.xaml
''' </summary>
Public Class Tätigkeiten

    ''' <summary>
    ''' The OK handler edits this instance directly, so the caller sees the changes on the object it
    ''' passed in.
    ''' </summary>
    Private _Tätigkeit As WinArchivData.Tätigkeit

    ''' <summary>
    ''' Defaults to True, so closing by the title bar or Abbrechen both report a cancel; only a
    ''' validated OK sets it False.
    ''' </summary>
    Public Property Cancel As Boolean = True
    Public Property Tätigkeit As WinArchivData.Tätigkeit
        Get
            Return Me._Tätigkeit
        End Get
        Set(value As WinArchivData.Tätigkeit)
            Me._Tätigkeit = value
            ' This refills every control immediately, so assign only after New has run
            ' InitializeComponent.
            Me.SetProperties()
        End Set
    End Property


#Region "Control Event Handler"
    Private Sub Evt_chkWiedervorlage_Checked(sender As Object, e As RoutedEventArgs) Handles chkWiedervorlage.Checked, chkWiedervorlage.Unchecked
        Try
            ' Unchecking clears the date so no stale reminder remains; checking proposes a date
            ' only when none is set, which keeps a stored date loaded by SetProperties.
            raddtpWiedervorlage.IsEnabled = (chkWiedervorlage.IsChecked = True)
            If chkWiedervorlage.IsChecked = False Then
                If Not IsNothing(raddtpWiedervorlage.SelectedDate) Then raddtpWiedervorlage.SelectedDate = Nothing
            End If
            If chkWiedervorlage.IsChecked Then
                If IsNothing(raddtpWiedervorlage.SelectedDate) Then
                    ' Based on the activity date, or on today if none is chosen.
                    Dim dtWiedervorlage As Date = If(raddtpDatum.SelectedDate, Date.Now)
                    dtWiedervorlage = DateAdd(DateInterval.Day, 2, dtWiedervorlage)     ' Tätigkeitsdatum + 2 Tage
                    ' With Sunday as first day, 7 is Saturday and 1 is Sunday; both shift to
                    ' Monday, e.g. Thursday + 2 = Saturday, + 2 = Monday, and Friday + 2 = Sunday,
                    ' + 1 = Monday.
                    If (Weekday(dtWiedervorlage, FirstDayOfWeek.Sunday) = 7) Then
                        dtWiedervorlage = DateAdd(DateInterval.Day, 2, dtWiedervorlage)
                    ElseIf (Weekday(dtWiedervorlage, FirstDayOfWeek.Sunday) = 1) Then
                        dtWiedervorlage = DateAdd(DateInterval.Day, 1, dtWiedervorlage)
                    End If
                    raddtpWiedervorlage.SelectedDate = dtWiedervorlage
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                ' A failed check leaves the window open with focus on the offending field.
                If Not Me.CheckTätigkeit() Then Exit Sub
                Dim Kategorie As RadComboBoxItem = DirectCast(radcboKategorie.SelectedItem, RadComboBoxItem)
                Me._Tätigkeit.wr = txtBeschreibung.Text.Trim()
                ' Title is tag, space, name; the outer Trim drops the space when the tag is empty.
                ' Tag "Besuch" and name "Meier" give "Besuch Meier", which SetProperties splits
                ' again when loading.
                Me._Tätigkeit.Titel = (Kategorie.Tag.ToString() + " " + txtBezeichnung.Text.Trim()).Trim()
                ' Value cannot throw here because CheckTätigkeit already rejected an empty date.
                Me._Tätigkeit.Datum = raddtpDatum.SelectedDate.Value
                Me._Tätigkeit.Mitarbeiter = radcboMitarbeiter.SelectedItem.ToString()
                Me._Cancel = False
            Else
                Me._Cancel = True
            End If
            ' Runs for both buttons, after Cancel has been set.
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_Tätigkeiten_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Me.InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Control Methodes"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Checks fields in screen order and stops at the first failure, showing a hint and focusing
    ''' that field; an exception also returns False, so OK never saves after an error.
    ''' </summary>
    Private Function CheckTätigkeit() As Boolean
        Try
            If Me.txtBezeichnung.Text.Trim() = String.Empty Then
                MessageBox.Show("Bitte geben Sie einen Bezeichnungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                txtBezeichnung.Focus()
                Return False
            End If
            If IsNothing(raddtpDatum.SelectedDate) Then
                MessageBox.Show("Bitte geben Sie das Erfassungsdatum ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                raddtpDatum.Focus()
                Return False
            End If
            If chkWiedervorlage.IsChecked Then
                If IsNothing(raddtpWiedervorlage.SelectedDate) Then
                    MessageBox.Show("Bei aktivierter Wiedervorlage müssen Sie ein Wiedevorlagedatum definieren.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                    raddtpWiedervorlage.Focus()
                    Return False
                End If
            End If
            If Me.txtBeschreibung.Text.Trim() = String.Empty Then
                MessageBox.Show("Bitte geben Sie den Beschreibungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                txtBeschreibung.Focus()
                Return False
            End If
            Return True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    Private Sub InitControls()
        Try

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub SetProperties()
        Try
            ' A missing project number is shown as "-".
            If String.IsNullOrEmpty(Me._Tätigkeit.PrjRepNr) Then
                Me.txbProjekt.Text = "-"
            Else
                Me.txbProjekt.Text = Me._Tätigkeit.PrjRepNr
            End If
            Me.txbKunde.Text = AppSettings.Kunde.Name1 + " (" + AppSettings.Kunde.KundenNr + ")"

            Dim idx As Integer
            ' The stored Mitarbeiter is selected if it is in the user list and appended and
            ' selected if not; with no stored name, the first user is selected.
            Dim items As List(Of String) = ProjektData.GetDataBenutzer()
            With Me.radcboMitarbeiter
                .Items.Clear()
                For Each item As String In items
                    .Items.Add(item)
                Next
                If Not String.IsNullOrEmpty(Me._Tätigkeit.Mitarbeiter) Then
                    idx = items.IndexOf(Me._Tätigkeit.Mitarbeiter)
                    If idx < 0 Then         ' nur bei Nutzung Win-Archiv-Leitstand, Mitarbeiter (Benutzer) nicht vorhanden (war vorher nicht bekannt)
                        .Items.Add(Me._Tätigkeit.Mitarbeiter)
                        .SelectedIndex = .Items.Count - 1
                    Else
                        .SelectedIndex = idx
                    End If
                Else
                    .SelectedIndex = 0
                End If
                ' Fallback entry so the OK handler always has a selected Mitarbeiter to read.
                If .Items.Count = 0 Then
                    .Items.Add("Allgemein")
                    .SelectedIndex = 0
                End If
            End With

            With Me.radcboKategorie
                .Items.Clear()
                ' Besuch is always the first entry; its Tag is the first title prefix defined for
                ' that internal category.
                .Items.Add(New RadComboBoxItem() With {.Content = "Besuch", .Tag = WinArchivData.Tätigkeit.GetKategorieTitelPrefix(ArchivKategorie.EnumInterneKategorie.Besuch).FirstOrDefault()})
                If Me._Tätigkeit.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Besuch Then
                    .SelectedIndex = .Items.Count - 1
                End If
                Dim Kategorien As List(Of ArchivKategorie) = ProjektData.GetArchivKategorien(ArchivKategorie.EnumKategorieArt.Alle, "")
                For Each Kat As ArchivKategorie In Kategorien
                    If Kat.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                        .Items.Add(New RadComboBoxItem() With {.Content = Kat.Bezeichnung, .Tag = Kat.Bezeichnung})
                        ' Appending a space to both sides matches whole words only: "Besuch Meier"
                        ' matches "Besuch", but "Besuchsbericht" does not. Each later match
                        ' overrides the selection, so the last matching category wins.
                        If (Me._Tätigkeit.Titel.ToUpper() + " ").StartsWith(Kat.Bezeichnung.ToUpper() + " ") Then
                            .SelectedIndex = .Items.Count - 1
                        End If
                    End If
                Next
                ' With no match, the Besuch entry at index 0 is selected.
                If .SelectedIndex < 0 Then
                    .SelectedIndex = 0
                End If
            End With
            Dim Kategorie As RadComboBoxItem = DirectCast(radcboKategorie.SelectedItem, RadComboBoxItem)
            Dim bezeichnung = Me._Tätigkeit.Titel
            Dim KategorieTitel = Kategorie.Tag.ToString()
            If (bezeichnung.ToUpper() + " ").StartsWith(KategorieTitel.ToUpper() + " ") Then
                ' Mid is 1-based, so Length + 2 skips the prefix and its space: "Besuch Meier"
                ' with tag "Besuch" (6 chars) starts at 8 and gives "Meier".
                bezeichnung = Mid(bezeichnung, KategorieTitel.Length + 2)
            End If
            txtBezeichnung.Text = bezeichnung.Trim()
            raddtpDatum.SelectedDate = Me._Tätigkeit.Datum

            Dim ErrMsg As String = ""
            ' Errors come back through ErrMsg instead of being thrown; on error the details are
            ' shown, the description is still filled, and the reminder controls are left as they
            ' were.
            Dim Erinnerung As Common.VB.Data.Entities.Erinnerung = ProjektData.GetDataTätigkeitenErinnerung(Me._Tätigkeit.RecordNr, ErrMsg)
            If Not String.IsNullOrEmpty(ErrMsg) Then
                Dim strMsg As String = "Fehler beim Einlesen der Wiedervorlage-Daten:"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg + vbCrLf + vbCrLf + ErrMsg, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                txtBeschreibung.Text = Me._Tätigkeit.wr
                Exit Sub
            End If

            Dim Wiedervorlage As Date? = If(Not IsNothing(Erinnerung), Erinnerung.Datum, Nothing)
            ' Setting IsChecked can raise the Checked handler, which proposes a default date; the
            ' assignment to SelectedDate below then replaces it with the stored value, so this
            ' order matters.
            chkWiedervorlage.IsChecked = Not IsNothing(Wiedervorlage)
            raddtpWiedervorlage.IsEnabled = Not IsNothing(Wiedervorlage)
            raddtpWiedervorlage.SelectedDate = Wiedervorlage

            txtBeschreibung.Text = Me._Tätigkeit.wr
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
