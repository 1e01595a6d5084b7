' Lets the user pick one print list, set its options and choose which print module the view model
' uses. Expanding one expander collapses all the others and hides their header buttons, then shows
' the current expander's button. It then sets VM.DruckListen.Modul for that list and fills its
' combo boxes or grids, mostly relative to AppSettings.SelectedDate. The A3/A4 radio buttons later
' overwrite Modul from their Tag. The helper functions build the week and month item lists that
' the expander handler assigns as ItemsSource.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports CodeDOM
Imports System.Windows.Media.Animation
Imports CommonPlanBZP.DataObjects.ClassTools
Imports CommonPlanBZP.VM
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls


Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Orders two files by LastWriteTimeUtc, oldest first, in the shape of a Comparison(Of
    ''' FileInfo) for List.Sort. If the comparison throws, the error is shown and the function falls
    ''' off its end, so it returns 0 and the pair counts as equal.
    ''' </summary>
    Public Shared Function SortByCreationTimeUTC(item1 As FileInfo, item2 As FileInfo) As Integer
        Try
            Return item1.LastWriteTimeUtc.CompareTo(item2.LastWriteTimeUtc)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Function


#Region "Radio-Button-Event"

    ''' <summary>
    ''' The Tag of each format radio button holds the module string for that list and page size. The
    ''' IsLoaded check ignores Checked events raised before the control is loaded. The Expanded
    ''' handler sets Modul from the checked button anyway when a section opens.
    ''' </summary>
    Private Sub Event_radDruckFormat_Checked(sender As Object, e As RoutedEventArgs) Handles radArbeitseinteilungTagFormatA4.Checked, radArbeitseinteilungTagFormatA3.Checked, radArbeitseinteilungWocheFormatA4.Checked, radArbeitseinteilungWocheFormatA3.Checked, radKolonnenübersichtWocheFormatA4.Checked, radKolonnenübersichtWocheFormatA3.Checked
        Try
            If IsLoaded Then
                VM.DruckListen.Modul = CStr(CType(sender, FrameworkElement).Tag)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region


#Region "Expander-Event (Für PrintID nur Public-Declarationen verwenden!)"

    ''' <summary>
    ''' Gives the expander stack accordion behaviour, with only one section open and only its print
    ''' button visible. It also prepares the data for the section that was just opened. Any
    ''' exception is shown through CdMsgBox instead of being passed on to WPF.
    ''' </summary>
    Private Sub Event_radexpDruck_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpDruckArbeitseinteilungTag.Expanded, radexpDruckArbeitseinteilungWoche.Expanded, radexpDruckTagesplanungProjektbezogen.Expanded, radexpDruckKolonnenÜbersichtWoche.Expanded, radexpDruckMitarbeiterÜbersichtMonat.Expanded, radexpDruckMitarbeiterÜbersichtJahr.Expanded, radexpDruckAbwesenheitJahresübersicht.Expanded, radexpDruckDokumenationArbeitszeit.Expanded, radexpDruckZollListe.Expanded, radexpDruckBilddoku.Expanded, radexpDruckBautagebuchProjekt.Expanded, radexpDruckBautagebuchTagesplanung.Expanded, radexpDruckProjektStundenNachweis.Expanded
        Try
            ' Alle Haeder zuklappen
            For Each element As UIElement In stpExpanders.Children
                ' Only RadExpander children of stpExpanders take part; any other children of the
                ' stack panel are left as they are.
                If TypeOf element Is RadExpander Then
                    Dim rad As RadExpander = CType(element, RadExpander)
                    ' Reference comparison, so the expander that raised the event stays open and
                    ' keeps its buttons.
                    If rad IsNot CType(sender, RadExpander) Then  ' Den aktuellen nicht !
                        rad.IsExpanded = False
                        ' alle Buttons unsichtbar machen
                        Dim header As Object = rad.Header
                        ' Assumes the header layout is a StackPanel holding nested StackPanels
                        ' that contain the buttons. A header of any other shape is skipped without
                        ' an error.
                        If TypeOf header Is StackPanel Then
                            Dim sp As StackPanel = CType(header, StackPanel)
                            For Each uielem2 As UIElement In sp.Children
                                If TypeOf uielem2 Is StackPanel Then
                                    Dim spSub As StackPanel = CType(uielem2, StackPanel)
                                    For Each uielem3 As UIElement In spSub.Children
                                        If TypeOf uielem3 Is Button Then
                                            Dim btn As Button = CType(uielem3, Button)
                                            btn.Visibility = Visibility.Collapsed
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            ' Kopfdaten: Alle unsichtbar alles sichtbar machen (StackPanel)
            Dim headerAktuell As Object = CType(sender, RadExpander).Header
            ' In the opened header only the first Button of each inner StackPanel is made visible,
            ' because of the Exit For. Later buttons in the same panel stay as they were.
            If TypeOf headerAktuell Is StackPanel Then
                Dim sp As StackPanel = CType(headerAktuell, StackPanel)
                For Each uielem2 As UIElement In sp.Children
                    If TypeOf uielem2 Is StackPanel Then
                        Dim spSub As StackPanel = CType(uielem2, StackPanel)
                        For Each uielem3 As UIElement In spSub.Children
                            If TypeOf uielem3 Is Button Then
                                Dim btn As Button = CType(uielem3, Button)
                                btn.Visibility = Visibility.Visible
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' Each branch sets Modul and loads the inputs for one list. An expander with no
            ' matching branch keeps the previous Modul.
            If sender Is radexpDruckArbeitseinteilungTag Then
                If radArbeitseinteilungTagFormatA3.IsChecked = True Then
                    VM.DruckListen.Modul = CStr(CType(radArbeitseinteilungTagFormatA3, FrameworkElement).Tag)
                Else
                    VM.DruckListen.Modul = CStr(CType(radArbeitseinteilungTagFormatA4, FrameworkElement).Tag)
                End If

            ElseIf sender Is radexpDruckArbeitseinteilungWoche Then
                If radArbeitseinteilungWocheFormatA3.IsChecked = True Then
                    VM.DruckListen.Modul = CStr(CType(radArbeitseinteilungWocheFormatA3, FrameworkElement).Tag)
                Else
                    VM.DruckListen.Modul = CStr(CType(radArbeitseinteilungWocheFormatA4, FrameworkElement).Tag)
                End If
                ' The week list is rebuilt on every expand, so it follows any change of
                ' AppSettings.SelectedDate.
                radcboArbeiteinteilungWocheKW.ItemsSource = GetKalenderwochenArbeitseinteilungWoche()

            ElseIf sender Is radexpDruckTagesplanungProjektbezogen Then
                VM.DruckListen.Modul = "2015"
                ' With no planned projects the user is told so and the print button is hidden.
                ' Exit Sub leaves the grid's ItemsSource unchanged.
                If AppSettings.Projekte.Count = 0 Then
                    Dim text As String = "Für die Tagesplanung am: " & AppSettings.SelectedDate.ToString("dd.MM.yyyy") & " wurden keine Projekte geplant."
                    MessageBox.Show(text, "Tagesplanung (projektbezogen)", MessageBoxButton.OK, MessageBoxImage.Information)
                    btnPrintTagesplanungProjektbezogen.Visibility = Visibility.Collapsed
                    Exit Sub
                End If

                Dim projekte As New List(Of DataObjectProjekt)
                For Each t As DataObjectProjekt In AppSettings.Projekte
                    ' Entries whose PrjNr is the literal "99999999" are left out. Every remaining
                    ' project is marked IsSelected before it is shown.
                    If t.PrjNr <> "99999999" Then
                        Dim task As DataObjectProjekt = t
                        task.IsSelected = True
                        projekte.Add(task)
                    End If
                Next
                radgrdTagesPlanungProjektbezogen.ItemsSource = projekte

            ElseIf sender Is radexpDruckKolonnenÜbersichtWoche Then
                If radKolonnenübersichtWocheFormatA3.IsChecked = True Then
                    VM.DruckListen.Modul = CStr(CType(radKolonnenübersichtWocheFormatA3, FrameworkElement).Tag)
                Else
                    VM.DruckListen.Modul = CStr(CType(radKolonnenübersichtWocheFormatA4, FrameworkElement).Tag)
                End If

                With radcboKolonnenübersichtWocheKalenderwoche
                    .Items.Clear()
                    ' The list spans 20 weeks, starting 70 days (10 weeks) before the week start
                    ' of the selected date. Item 0 is that start minus 70 days, item 10 is the
                    ' selected week and item 19 is the start plus 63 days. Each Tag holds the
                    ' week's DateTime, and the label shows day 0 to day 5 of the week.
                    Dim datLoop As DateTime = GetDatumErsterTagWoche(AppSettings.SelectedDate)
                    ' Anfang 10 Wochen vor der sel. KW 
                    datLoop = DateAdd(DateInterval.Day, -70, datLoop)
                    For i As Integer = 1 To 20
                        Dim text As String = GetKalenderwoche(datLoop).ToString & ".KW (" & datLoop.ToString("dd.MM.yy") & "-" & (DateAdd(DateInterval.Day, 5, datLoop).ToString("dd.MM.yy") & ")")
                        .Items.Add(New RadComboBoxItem() With {.Content = text, .Tag = datLoop})
                        datLoop = DateAdd(DateInterval.Day, 7, datLoop)
                    Next
                    ' Index 10 is the week containing AppSettings.SelectedDate, because ten weeks
                    ' precede it in the list.
                    .SelectedIndex = 10
                End With

            ElseIf sender Is radexpDruckMitarbeiterÜbersichtMonat Then
                VM.DruckListen.Modul = "2009"
                radcboMitarbeiterübersichtMonat.ItemsSource = GetMonateMitarbeiterÜbersicht()

            ElseIf sender Is radexpDruckMitarbeiterÜbersichtJahr Then
                VM.DruckListen.Modul = "2018"
                With radcboMitarbeiterÜbersichtJahr
                    ' Offers the years before, of and after the selected date. For a selected year
                    ' Y the items are Y-1, Y and Y+1, each with the Integer year in its Tag, and
                    ' index 1 preselects Y.
                    Dim jahr As Integer = DatePart(DateInterval.Year, AppSettings.SelectedDate)
                    .Items.Clear()
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr - 1, .Content = (jahr - 1).ToString})
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr, .Content = (jahr).ToString})
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr + 1, .Content = (jahr + 1).ToString})
                    .SelectedIndex = 1
                End With

            ElseIf sender Is radexpDruckAbwesenheitJahresübersicht Then
                VM.DruckListen.Modul = "2002"
                ' The standard-project list is built only once, on the first expand. An extra
                ' "Alle" entry with StdPrjIndex 0 is put first, followed only by the projects
                ' flagged GültigMitarbeiter.
                If IsNothing(radcboStdProjekte.ItemsSource) Then
                    Dim projekte As New List(Of DataObjectProjektStandard)
                    projekte.Add(New DataObjectProjektStandard With {.Bezeichnung = "Alle", .Fix = True, .GültigFahrzeugGerät = False,
                                 .GültigMitarbeiter = True, .StdPrjIndex = 0})
                    For Each t As DataObjectProjektStandard In AppSettings.ProjektListStandard
                        If t.GültigMitarbeiter Then projekte.Add(t)
                    Next
                    With radcboStdProjekte
                        .ItemsSource = projekte
                        .SelectedIndex = 0
                    End With
                End If
                ' The "active employees only" checkbox is read only when the combo is still empty.
                ' Toggling it later has no effect through this handler.
                If IsNothing(radcboMitarbeiter.ItemsSource) Then ' Kompl. MA
                    Dim activeOnly As Boolean = chkAbwesenheitJahresübersichtNurAktiveMA.IsChecked = True
                    MitarbeiterAuswahlComboFuellen(radcboMitarbeiter, activeOnly, activeOnly, False)
                End If
                With radcboKalenderjahr
                    Dim jahr As Integer = DatePart(DateInterval.Year, AppSettings.SelectedDate)
                    .Items.Clear()
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr - 1, .Content = (jahr - 1).ToString})
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr, .Content = (jahr).ToString})
                    .Items.Add(New RadComboBoxItem() With {.Tag = jahr + 1, .Content = (jahr + 1).ToString})
                    .SelectedIndex = 1
                End With

            ElseIf sender Is radexpDruckBilddoku Then
                ' Needs an item to be selected in radcboFormatBildDoku, because its Tag supplies
                ' the module string.
                Dim item As RadComboBoxItem = CType(radcboFormatBildDoku.SelectedItem, RadComboBoxItem)
                VM.DruckListen.Modul = CStr(CType(item, FrameworkElement).Tag)
                Dim projekteAlle As List(Of DataObjectProjekt) = PlanData.ProjektData.GetDataProjekteTagesplanung(Nothing, False, False)
                Dim projekte As New List(Of DataObjectProjekt)
                ' The first entry, with Index 0, is a search placeholder, while real projects get
                ' Index 1. This lets the selection logic tell the two apart.
                projekte.Add(New DataObjectProjekt With {.Index = 0, .PrjBezeichnung = "Projekte suchen..." & vbNewLine & "(z.B.: alte Projekte)"})
                For Each p As DataObjectProjekt In projekteAlle
                    If p.PrjNr <> "99999999" Then
                        ' Only projects that have at least one picture get an entry, and the
                        ' picture count is shown in the label.
                        Dim anzBilder As Integer = GetAnzahlBilder(p.PrjNr, p.Reparatur)
                        If anzBilder > 0 Then
                            projekte.Add(New DataObjectProjekt With {.Index = 1, .IsSelected = True, .PrjNr = p.PrjNr, .Reparatur = p.Reparatur,
                                                                     .KundenNr = p.KundenNr, .Notizen = p.Notizen, .Suchbegriff = p.Suchbegriff,
                                                                     .PrjBezeichnung = p.PrjNr & " (" & anzBilder.ToString & " Bilder)" & vbNewLine & p.Suchbegriff})
                        End If
                    End If
                Next
                ' A count of 1 means only the placeholder was added, so no planned project has
                ' pictures.
                If projekte.Count = 1 Then
                    MessageBox.Show("Hinweis: In der aktuellen Tagesplanung sind keine Projekte mit zugeordneten Bildern." & vbNewLine &
                                    "Sie können auch bereits abgeschlossene- oder zukünftige Projekte drucken. Wählen Sie hierzu in der Projektliste den Eintrag: " & vbNewLine &
                                    "'Projekte suchen...'", "Drucken Bilder-Dokumentation", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
                radcboProjektAuswahl.ItemsSource = projekte


            ElseIf sender Is radexpDruckBautagebuchProjekt Then
                ' Modul is cleared and the previous project search results and search text are
                ' reset, so the section always opens empty.
                VM.DruckListen.Modul = ""
                VM.BautagebücherÜbersicht.Clear()
                txbBautagebuchProjekt.Text = String.Empty

            ElseIf sender Is radexpDruckBautagebuchTagesplanung Then
                VM.DruckListen.Modul = ""
                ' Reloads the site diaries for the selected date before checking the count. The
                ' message therefore reflects current data.
                BautagebuchTagesplanungGridAktualisieren()
                If VM.BautagebücherTagesplanung.Count = 0 Then
                    MessageBox.Show("Für die Tagesplanung am: " & AppSettings.SelectedDate.ToString("dd.MM.yy") & " liegen (noch) keine Bautagebücher vor.",
                                            "Auswahl Bautagebücher...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            ElseIf sender Is radexpDruckDokumenationArbeitszeit Then
                VM.DruckListen.Modul = "2019"
                ' The employee combo is filled once, using the checkbox state at that moment. The
                ' month list is rebuilt every time and starts at the current month.
                If IsNothing(radcboMitarbeiterDokumentationArbeitszeit.ItemsSource) Then
                    Dim activeOnly As Boolean = chkNurAktiveMADokumentationArbeitszeit.IsChecked = True
                    MitarbeiterAuswahlComboFuellen(radcboMitarbeiterDokumentationArbeitszeit, activeOnly, activeOnly, True)
                End If
                With radcboMonatDokumentationArbeitszeit
                    .ItemsSource = GetMonateDokumentationArbeitszeit()
                    .SelectedIndex = 0
                End With

            ElseIf sender Is radexpDruckZollListe Then
                VM.DruckListen.Modul = "2020"
                ' Same pattern as the working-time documentation and shares its month list. It
                ' sets a different Modul.
                If IsNothing(radcboMitarbeiterZollListe.ItemsSource) Then
                    Dim activeOnly As Boolean = chkNurAktiveMAZollListe.IsChecked = True
                    MitarbeiterAuswahlComboFuellen(radcboMitarbeiterZollListe, activeOnly, activeOnly, True)
                End If
                With radcboMonatZollListe
                    .ItemsSource = GetMonateDokumentationArbeitszeit()
                    .SelectedIndex = 0
                End With

            ElseIf sender Is radexpDruckProjektStundenNachweis Then
                VM.DruckListen.Modul = "2023"

            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears and refills the existing collection in place, so anything bound to that collection
    ''' instance sees the new items.
    ''' </summary>
    Private Sub BautagebuchTagesplanungGridAktualisieren()
        Dim bücher As List(Of DataObjectBautagebuchAuswahl) = Bautagebuch.GetBautagebücherTagesplanung(AppSettings.SelectedDate)
        VM.BautagebücherTagesplanung.Clear()
        bücher.ForEach(Sub(t)
                           VM.BautagebücherTagesplanung.Add(t)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Returns 21 weeks: ten weeks before the selected week, the selected week at index 10, and ten
    ''' after it. Labels cover day 0 to day 6 of each week. The Tag is a "dd.MM.yy" string, unlike
    ''' the DateTime tags of the column-overview combo. No item is preselected here.
    ''' </summary>
    Private Function GetKalenderwochenArbeitseinteilungWoche() As List(Of RadComboBoxItem)
        Dim li As New List(Of RadComboBoxItem)
        Dim dat As Date = GetDatumErsterTagWoche(AppSettings.SelectedDate)
        dat = DateAdd(DateInterval.Day, -70, dat)
        For i As Integer = 1 To 10
            li.Add(New RadComboBoxItem() With {.Content = GetKalenderwoche(dat).ToString & ". KW: (" & dat.ToString("dd.MM.") & "-" & DateAdd(DateInterval.Day, 6, dat).ToString("dd.MM.") & ")",
               .Tag = dat.ToString("dd.MM.yy")})
            dat = DateAdd(DateInterval.Day, 7, dat)
        Next
        ' Restarts from the selected week instead of continuing the loop. After ten 7-day steps
        ' from minus 70 days the values would match anyway.
        dat = GetDatumErsterTagWoche(AppSettings.SelectedDate)
        li.Add(New RadComboBoxItem() With {.Content = GetKalenderwoche(dat).ToString & ". KW: (" & dat.ToString("dd.MM.") & "-" & DateAdd(DateInterval.Day, 6, dat).ToString("dd.MM.") & ")",
               .Tag = dat.ToString("dd.MM.yy")})
        For i As Integer = 1 To 10
            dat = DateAdd(DateInterval.Day, 7, dat)
            li.Add(New RadComboBoxItem() With {.Content = GetKalenderwoche(dat).ToString & ". KW: (" & dat.ToString("dd.MM.") & "-" & DateAdd(DateInterval.Day, 6, dat).ToString("dd.MM.") & ")",
               .Tag = dat.ToString("dd.MM.yy")})
        Next
        Return li
    End Function

    ''' <summary>
    ''' Returns 12 months going back from the first day of the selected month, with the current
    ''' month at index 0. If the selected month is March, the items run March, February, January,
    ''' then December of the previous year and so on. Each Tag holds the first day of its month as a
    ''' DateTime.
    ''' </summary>
    Private Function GetMonateDokumentationArbeitszeit() As List(Of RadComboBoxItem)
        Dim li As New List(Of RadComboBoxItem)
        Dim dat As DateTime = New Date(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), 1)
        For i As Integer = 1 To 12
            li.Add(New RadComboBoxItem() With {.Content = GetMonatName(dat, False) & " " & DatePart(DateInterval.Year, dat).ToString, .Tag = dat})
            dat = DateAdd(DateInterval.Month, -1, dat)
        Next
        Return li
    End Function

    ''' <summary>
    ''' Returns 24 months in ascending order, starting 12 months before the selected month, so index
    ''' 12 is the selected month. If the selected month is March, the list runs from March of the
    ''' previous year to February of the next year. Truncating to day 1 after subtracting the 12
    ''' months makes every Tag the first of its month.
    ''' </summary>
    Private Function GetMonateMitarbeiterÜbersicht() As List(Of RadComboBoxItem)
        Dim li As New List(Of RadComboBoxItem)
        Dim dat As DateTime = DateAdd(DateInterval.Month, -12, AppSettings.SelectedDate)
        dat = New Date(DatePart(DateInterval.Year, dat), DatePart(DateInterval.Month, dat), 1)
        For i As Integer = 1 To 24
            li.Add(New RadComboBoxItem() With {.Content = GetMonatName(dat, False) & " " & DatePart(DateInterval.Year, dat).ToString, .Tag = dat})
            dat = DateAdd(DateInterval.Month, 1, dat)
        Next
        Return li
    End Function

#End Region

End Class
