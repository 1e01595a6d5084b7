' Checks a device out to an employee, optionally booking it on a project. The caller must set
' Gerät before the window renders, because the ContentRendered handler reads it to fill the image,
' labels, date and the employee and project lists. Choosing an employee can propose a project from
' that employee's WinPlaner assignment. OK validates the input and checks for a blocking period.
' It then stores a new GeräteVerwaltung record, reloads the shared list, updates the device status
' and can print a withdrawal slip.
Imports Common.VB.Dialogs
Imports System.Windows.Media.Imaging
Imports system.IO
Imports Telerik.Windows.Controls
Imports System.Windows

Public Class AusLagern

    Private _Gerät As DataObjects.Gerät
    Public WriteOnly Property Gerät() As DataObjects.Gerät
        Set(ByVal value As DataObjects.Gerät)
            _Gerät = value
        End Set
    End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Dim ProjektNr As String = String.Empty
        Dim Auftrag As String
        Dim Reparatur As Boolean

        Try


            If CType(sender, RadButton).Name = "radbtnOK" Then

                ' Without an employee the handler leaves the window open and opens the dropdown so
                ' the user can pick one.
                With radcboMitarbeiter
                    If IsNothing(.SelectedItem) Then
                        MessageBox.Show("Bitte wählen Sie einen Mitarbeiter aus.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                        .IsDropDownOpen = True
                        .Focus()
                        Exit Sub
                    End If
                End With

                Dim strMitarbeiter As String
                Dim strProjkekt As String = String.Empty
                Dim strMitarbeiterNr As String
                Dim strProjkektNr As String = String.Empty

                ' The project is optional; if none is chosen, ProjektNr stays empty and Reparatur
                ' stays False.
                If Not IsNothing(radacbFilterProjekt.SelectedItem) Then
                    With CType(radacbFilterProjekt.SelectedItem, DataObjects.Projekt)
                        ProjektNr = .PrjNr
                        strProjkekt = .Display
                        Reparatur = .Reparatur
                    End With
                End If


                ' Nummer is what goes into the stored record, while Name1 is printed as the
                ' employee name on the slip.
                strMitarbeiter = CType(radcboMitarbeiter.SelectedItem, DataObjects.Mitarbeiter).Nummer
                strMitarbeiterNr = CType(radcboMitarbeiter.SelectedItem, DataObjects.Mitarbeiter).Name1

                ' This gives "S" followed by twelve digits (two-digit year, month, day, hour,
                ' minute, second), so two checkouts in the same second get the same order number.
                Auftrag = "S" + DateTime.Now.ToString("yyMMddHHmmss")
                ' A non-Nothing result is treated as the blocking reason for the chosen issue
                ' date. In that case the dialog stays open without saving.
                Dim meldung As String = Classes.ProjektData.CheckDataGeräteVerwaltung(raddtpAusgabe.SelectedValue, _Gerät.FM_Index)

                If Not IsNothing(meldung) Then
                    Dim meldunggesamt As String = "Das Gerät: " + _Gerät.Bezeichnung + " ist zu diesem Zeitpunkt gesperrt." + Chr(13) + Chr(10) + "Grund: " + meldung.ToString()
                    MessageBox.Show(meldunggesamt, "prüfe Sperrzeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                End If

                Dim objNewGeräteVerwaltung As DataObjects.GeräteVerwaltung
                objNewGeräteVerwaltung = New DataObjects.GeräteVerwaltung With {.CheckOut = raddtpAusgabe.SelectedValue,
                                                                                .FM_Index = _Gerät.FM_Index,
                                                                                .GUID = Guid.NewGuid.ToString,
                                                                                .Nummer = strMitarbeiter,
                                                                                .PrjNr = ProjektNr,
                                                                                .Reparatur = Reparatur,
                                                                                .Auftrag = Auftrag}

                ' The record is saved first and the shared GeräteVerwaltung list is then reloaded
                ' from the store, so later readers see the new entry before the device status is
                ' changed.
                Classes.ProjektData.SetDataGeräteVerwaltungOut(New List(Of DataObjects.GeräteVerwaltung) From {objNewGeräteVerwaltung})
                Classes.ProjektData.GeräteVerwaltung = Classes.ProjektData.GetDataGeräteVerwaltung

                Classes.ProjektData.SetStatusGerätCheckInOut(objNewGeräteVerwaltung.FM_Index, False)


                ' Printing is offered only after the booking is stored, so answering No still
                ' completes the checkout.
                If MessageBox.Show("Wollen Sie für das Gerät: " + _Gerät.Bezeichnung + " ein Entnahmeschein drucken?", "Ausgabe Entnahmeschein...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    Dim objGeräte As New List(Of DataObjects.Gerät)
                    objGeräte.Add(_Gerät)
                    ' The slip holds one line (EntnahmeNr 1) with the order number as slip ID,
                    ' stamped as "dd.MM.yyyy (HH:mm)".
                    Classes.Reporting.PrintEntnahmescheinPro(New List(Of DataObjects.ScanData) From {New DataObjects.ScanData() With {.EntnahmeNr = 1, .MitarbeiterName = strMitarbeiterNr, .EntnahmeScheinID = Auftrag, .GeräteNummer = _Gerät.Nummer, .GeräteBezeichnung = _Gerät.Bezeichnung, .Notizen = "", .Projekt = ProjektNr}}, Date.Now.ToString("dd.MM.yyyy") + " (" + Date.Now.ToString("HH:mm") + ")")

                End If

            End If

            ' This is reached after Cancel or a completed OK. Validation failures and blocked
            ' dates return earlier and keep the window open.
            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' If Gerät was never set, the first access throws, and the error is shown through CdMsgBox.
    ''' </summary>
    Private Sub Event_AusLagern_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try

            ' The fallback image path is written back into the passed Gerät object, so the
            ' caller's instance keeps it.
            If String.IsNullOrEmpty(_Gerät.BildPfad) Then
                _Gerät.BildPfad = Classes.ApplicationWinControl.EXEPath + "\BilderGeräte\NoImage.jpg"
            End If

            imgGerät.Source = New BitmapImage(New Uri(_Gerät.BildPfad, UriKind.Absolute))
            lblGeräteNr.Content = "Geräte-Nr.: " + _Gerät.Nummer.ToString()
            lblGeräteBez.Content = _Gerät.Bezeichnung
            ' The issue date defaults to the current moment.
            raddtpAusgabe.SelectedValue = Date.Now

            radcboMitarbeiter.ItemsSource = Classes.ProjektData.Mitarbeiter
            radacbFilterProjekt.ItemsSource = Classes.ProjektData.Projekte

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' A WinPlaner suggestion is made only when no project has been selected yet. This way a manual
    ''' project choice is not overwritten when the employee changes.
    ''' </summary>
    Private Sub Event_radcboMitarbeiter_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboMitarbeiter.SelectionChanged
        Try
            Dim objMi As DataObjects.Mitarbeiter = CType(radcboMitarbeiter.SelectedItem, DataObjects.Mitarbeiter)
            If IsNothing(radacbFilterProjekt.SelectedItem) AndAlso Not IsNothing(objMi) Then
                Dim strMi As String = objMi.Nummer
                Dim strBezug As String = Classes.ProjektData.GetDataBezügeMitarbeiterWinPlaner(strMi, CType(raddtpAusgabe.SelectedDate, DateTime))
                If Not IsNothing(strBezug) Then
                    ' The suggestion is dropped silently if the returned project number is not in
                    ' the loaded project list.
                    Dim objProjekt As DataObjects.Projekt = Classes.ProjektData.Projekte.Find(Function(p) p.PrjNr = strBezug)
                    If Not IsNothing(objProjekt) Then
                        Dim meldungWinPlaner As String = "Mitarbeiter: " + objMi.Name1 + " wurde im WinPlaner am " + CType(raddtpAusgabe.SelectedDate, DateTime).ToString("dd.MM.yy") + " das Projekt: " + objProjekt.PrjNr
                        If Not String.IsNullOrEmpty(objProjekt.Suchbegriff) Then
                            meldungWinPlaner += " (" + objProjekt.Suchbegriff + ")"
                        End If
                        meldungWinPlaner += " zugeordnet. " + Chr(13) + Chr(10)
                        meldungWinPlaner += "Wollen Sie das Gerät auf das Projekt: " + objProjekt.PrjNr + " buchen?"

                        If MessageBox.Show(meldungWinPlaner, "prüfe Verknüpfung zum WinPlaner...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                            ' Setting the project here means a later employee change no longer
                            ' triggers a suggestion.
                            radacbFilterProjekt.SelectedItem = objProjekt

                        End If

                    End If
                End If


            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A right-click on the device image unlocks the issue-date picker for manual editing.
    ''' </summary>
    Private Sub Image_MouseRightButtonDown_1(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        raddtpAusgabe.IsEnabled = True
        raddtpAusgabe.IsReadOnly = False
    End Sub

End Class
