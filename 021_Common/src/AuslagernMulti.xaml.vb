' This window books several devices out to one employee at once, with an optional project. Setting
' Geräte binds the device list to the selection list. Rendering loads employees and projects from
' ProjektData and sets the issue date to now. Choosing an employee while no project is set can
' preselect that employee's planned project. The OK handler skips devices the user declines or
' that are locked, saves one record per remaining device under a shared order number, reloads the
' shared device data and may print a withdrawal slip before closing.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports DataObjects
Imports Telerik.Windows.Controls

Partial Public Class AuslagernMulti

    Private _Geräte As List(Of Gerät)

    ''' <summary>
    ''' Write-only. Setting it also makes the list the ItemsSource that the OK handler loops over,
    ''' so it must be set before the user confirms.
    ''' </summary>
    Public WriteOnly Property Geräte As List(Of Gerät)
        Set(value As List(Of Gerät))
            _Geräte = value
            radlstGeräteSelected.ItemsSource = _Geräte
        End Set
    End Property

    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Dim ListOfGerätEnt As New List(Of Gerät)
        Dim MitarbeiterName As String = String.Empty
        Dim MitarbeiterNr As String = String.Empty
        Dim ProjektNr As String = String.Empty
        Dim ProjektDisplay As String = String.Empty

        Dim Reparatur As Boolean
        ' The order number is "S" plus the time to the second in twelve digits. Every record saved
        ' in this call and the printed slip share it.
        Dim Auftrag As String = "S" & DateTime.Now.ToString("yyMMddHHmmss")
        Try
            ' Any other button skips checks and booking, but still reloads the shared data and
            ' closes the window.
            If DirectCast(sender, RadButton).Name = "radbtnOK" Then
                Dim rad As RadComboBox = Me.radcboMitarbeiter
                If IsNothing(rad.SelectedItem) Then
                    MessageBox.Show("Bitte wählen Sie einen Mitarbeiter aus.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                    rad.IsDropDownOpen = True
                    rad.Focus()
                    Return
                End If
                rad = Nothing

                ' The project is optional. Without one, ProjektNr stays empty and Reparatur stays
                ' False for every record.
                If Not IsNothing(Me.radacbFilterProjekt.SelectedItem) Then
                    Dim selPrj = CType(Me.radacbFilterProjekt.SelectedItem, Projekt)
                    ProjektNr = selPrj.PrjNr
                    ProjektDisplay = selPrj.Display
                    Reparatur = selPrj.Reparatur
                End If

                MitarbeiterNr = CType(Me.radcboMitarbeiter.SelectedItem, Mitarbeiter).Nummer
                MitarbeiterName = CType(Me.radcboMitarbeiter.SelectedItem, Mitarbeiter).Name1
                Dim check As Boolean
                Dim ListOfVerwaltung As New List(Of GeräteVerwaltung)
                ' This reads the list given to Geräte, not the control's current Items collection.
                For Each sGer As Gerät In radlstGeräteSelected.ItemsSource
                    check = False
                    ' When the user declines a defective device, check becomes True. The device is
                    ' then skipped without a lock check and is neither booked nor printed.
                    If sGer.Defekt Then
                        If MessageBox.Show($"Das Gerät: {sGer.Bezeichnung} wurde als defekt gekennzeichnet.{vbNewLine}Grund: {sGer.Notizen}{vbNewLine}Wollen Sie das Gerät dennoch auslagern?",
                                            "", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                            check = True
                        End If
                    End If

                    If Not check Then
                        ' A non-Nothing result is the lock reason for this device at the chosen
                        ' issue time. The device is then only reported and skipped.
                        Dim isLocked = Classes.ProjektData.CheckDataGeräteVerwaltung(Me.raddtpAusgabe.SelectedValue.Value, sGer.FM_Index)
                        If Not IsNothing(isLocked) Then
                            MessageBox.Show($"Das Gerät: {sGer.Bezeichnung} ist zu diesem Zeitpunkt gesperrt.{vbNewLine}Grund: {isLocked}",
                                            "prüfe Sperrzeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Else
                            Dim tmp As New GeräteVerwaltung With {.CheckOut = Me.raddtpAusgabe.SelectedValue, .FM_Index = sGer.FM_Index, .GUID = Guid.NewGuid.ToString,
                                                                  .Nummer = MitarbeiterNr, .PrjNr = ProjektNr, .Reparatur = Reparatur, .Auftrag = Auftrag}

                            ' Each device that passes is collected and all are saved together
                            ' after the loop, so a later error books none of them.
                            ListOfVerwaltung.Add(tmp)

                            ' Only devices that reach this point are booked, so only they drive
                            ' the print prompt and the slip rows.
                            ListOfGerätEnt.Add(sGer)
                        End If
                    End If
                Next
                If ListOfVerwaltung.Count > 0 Then
                    Classes.ProjektData.SetDataGeräteVerwaltungOut(ListOfVerwaltung)
                End If

            End If
            ' This reload also runs after Cancel, so the shared device data is fresh whichever
            ' button closed the window.
            Classes.ProjektData.GeräteVerwaltung = Classes.ProjektData.GetDataGeräteVerwaltung()
            Classes.ProjektData.SetStatusGerätCheckInOut(0, True)

            If ListOfGerätEnt.Count > 0 Then
                Dim ListOfScanDaten As New List(Of ScanData)
                ' The wording uses the singular for one booked device and the plural for two or
                ' more.
                If MessageBox.Show($"Wollen Sie für {IIf(ListOfGerätEnt.Count = 1, "das Gerät", "die Geräte").ToString} ein Entnahmeschein drucken?",
                                   "Ausgabe Entnahmeschein...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    For Each gerät In ListOfGerätEnt
                        ' Each booked device gets one slip row. Every row has EntnahmeNr 1 and the
                        ' shared order number as the slip ID.
                        ListOfScanDaten.Add(New DataObjects.ScanData With {.EntnahmeNr = 1, .MitarbeiterName = MitarbeiterName, .EntnahmeScheinID = Auftrag,
                                                                           .GeräteNummer = gerät.Nummer, .GeräteBezeichnung = gerät.Bezeichnung,
                                                                           .Notizen = String.Empty, .Projekt = ProjektNr})
                    Next

                    ' The slip header gets the current time formatted as dd.MM.yyyy (HH:mm).
                    Classes.Reporting.PrintEntnahmescheinPro(ListOfScanDaten, DateTime.Now.ToString("dd.MM.yyyy") & " (" & DateTime.Now.ToString("HH:mm") & ")")
                End If
            End If
            ' The window closes only when no exception occurs. On error the dialog is shown and
            ' the window stays open, so the user can retry.
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_AusLagern_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            radcboMitarbeiter.ItemsSource = Classes.ProjektData.Mitarbeiter
            radacbFilterProjekt.ItemsSource = Classes.ProjektData.Projekte
            raddtpAusgabe.SelectedValue = Date.Now
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboMitarbeiter_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboMitarbeiter.SelectionChanged
        Dim selMitarbeiter As Mitarbeiter = CType(radcboMitarbeiter.SelectedItem, Mitarbeiter)
        ' The suggestion runs only when no project is chosen yet, an employee is selected and the
        ' issue date has a value. A project chosen earlier is never replaced.
        If IsNothing(radacbFilterProjekt.SelectedItem) AndAlso Not IsNothing(selMitarbeiter) AndAlso Me.raddtpAusgabe.SelectedDate.HasValue Then
            Dim MitarbeiterNr As String = selMitarbeiter.Nummer

            ' A result of Nothing means the employee has no planned project for that date, and
            ' nothing is suggested.
            Dim PlanPrjNr = Classes.ProjektData.GetDataBezügeMitarbeiterWinPlaner(MitarbeiterNr, Me.raddtpAusgabe.SelectedDate.Value)
            If Not IsNothing(PlanPrjNr) Then
                ' The planned number must also match a loaded project. Otherwise the user is not
                ' asked.
                Dim selProjekt As Projekt = Classes.ProjektData.Projekte.Find(Function(fc) fc.PrjNr = PlanPrjNr)

                If Not IsNothing(selProjekt) Then
                    Dim display As String = "Mitarbeiter: " & selMitarbeiter.Name1 & " wurde im WinPlaner am " & Me.raddtpAusgabe.SelectedDate.Value.ToString("dd.MM.yy") & " das Projekt: " & selProjekt.PrjNr
                    If Not String.IsNullOrEmpty(selProjekt.Suchbegriff) Then
                        display = display & " (" & selProjekt.Suchbegriff & ")"
                    End If
                    display &= " zugeordnet. " & vbNewLine
                    ' The question text counts the list's items to choose between the singular and
                    ' plural wording.
                    If Me.radlstGeräteSelected.Items.Count = 1 Then
                        display &= "Wollen Sie das Gerät auf das Projekt: " & selProjekt.PrjNr & " buchen?"
                    Else
                        display &= "Wollen Sie die Geräte auf das Projekt: " & selProjekt.PrjNr & " buchen?"
                    End If
                    If MessageBox.Show(display, "prüfe Verknüpfung zum WinPlaner...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        ' Setting the project box here is what the OK handler later reads as the
                        ' booking project.
                        radacbFilterProjekt.SelectedItem = selProjekt
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right-click makes the issue date picker editable. Its date is used both for the lock check
    ''' and as each record's CheckOut time.
    ''' </summary>
    Private Sub Image_MouseRightButtonDown_1(sender As Object, e As MouseButtonEventArgs)
        raddtpAusgabe.IsEnabled = True
        raddtpAusgabe.IsReadOnly = False
    End Sub

End Class
