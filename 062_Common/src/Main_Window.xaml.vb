' Works out which project number stands behind the current selection in the planning schedule,
' finds construction phases by appointment URL, sets up the WinArchivDMS document interface,
' rebuilds the weather panel and clears the project header fields. Most of the state lives in
' AppSettings: the company's default planning view decides which schedule control is read, and
' AppSettings.ProjektÜbersichtBauphasen is the phase list that all three URL lookups search. When
' an exception occurs, each routine shows a message box and then returns Nothing or False, so
' callers only ever see an empty result and never an exception.
#Region "Imports"
Imports System.Web.UI.WebControls.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports AutoCompleteTextBox.Editors
Imports Common.VB.Converters
Imports Common.VB.Dialogs
Imports CommonPlanBZP
Imports CommonPlanBZP.DataObjects
Imports Geocoding
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.ScheduleView
Imports Codex.OpenWeatherMap
Imports System.Windows.Media.Imaging
Imports Dokumentenmanagement.API

#End Region

Partial Public Class Main
    Inherits System.Windows.Window

#Region " Routinen Weather"
    ''' <summary>
    ''' Gets the project number from the active schedule according to
    ''' AppSettings.EinstellungenFirma.AnsichtDefaultEnum. A selected slot takes precedence over a
    ''' selected appointment. In the appointment case, the Standard view uses the first resource's
    ''' DisplayName and Kolonnenplanung uses the Subject. When that value is "Reparatur", the
    ''' appointment URL is looked up in the phase list to get the real number and the repair flag.
    ''' pbolReparatur is written only in those "Reparatur" paths; otherwise it keeps the caller's
    ''' value.
    ''' </summary>
    Private Function GetProjektNrFromScheduleView(Optional ByRef pbolReparatur As Boolean = False) As String


        ' Stays Nothing when the default view is neither Standard nor Kolonnenplanung, so the
        ' method then drops into the appointment branch, finds no appointment and returns Nothing.
        Dim SelectedSlot As Slot
        Dim strPrjNr As String
        Dim SelectedAppoinment As Appointment

        Try


            '=================================================================================================
            'Dies hat den Nachteil, das es immer nur einen Projektteil gibt (Ausbau)
            '=================================================================================================
            ' Ich suche nach der ersten Bauphase und setze danach alles bis zur letzten Bauphase.
            '=================================================================================================
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                '=============================================================
                'radSchedProjektÜbersicht is Declared in InitializeComponent
                '=============================================================
                SelectedSlot = radSchedProjektÜbersicht.SelectedSlot


            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                ' In Kolonnenplanung the selection is read from the schedule inside the
                ' Kolonnenplanung control, not from radSchedProjektÜbersicht.
                SelectedSlot = Kolonnenplanung.radschedKolonnenÜbersicht.SelectedSlot

            End If


            ' No slot is selected, so the method falls back to the selected appointment of the
            ' same view.
            If IsNothing(SelectedSlot) Then

                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then

                    SelectedAppoinment = radSchedProjektÜbersicht.SelectedAppointment
                    If IsNothing(SelectedAppoinment) Then
                        Return Nothing
                    Else
                        ' An appointment with no resources raises here; the Catch below then shows
                        ' the error and the function returns Nothing.
                        strPrjNr = SelectedAppoinment.Resources.Item(0).DisplayName
                    End If

                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then

                    SelectedAppoinment = Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment
                    If IsNothing(SelectedAppoinment) Then
                        Return Nothing
                    Else
                        ' In Kolonnenplanung the appointment Subject carries the project number
                        ' directly.
                        strPrjNr = SelectedAppoinment.Subject
                    End If
                End If

                If Not IsNothing(SelectedAppoinment) Then

                    ' "Reparatur" is a shared display name rather than a project number, so the
                    ' real number must come from the phase whose URL matches this appointment.
                    If strPrjNr = "Reparatur" Then
                        pbolReparatur = True

                        '====================================================================================================
                        'Die X.Subject eines Appointment ist nicht eindeutig, da es immer wieder den Namen x anhängen kann.
                        'Am sichtbaren Appointment kann aber die URL entnommen werden, die eine Eindeutigkeit bietet.
                        '====================================================================================================
                        Dim strURL As String = SelectedAppoinment.Url

                        '================================================================================================
                        'Problematik beim Auslesen der PrjNr aus jeder SlotAppointmentURL. Das Auslesen der PrjNr aus 
                        'jeder SlotAppointmentURL ist nur dann eindeutig, wenn das Bauvorhaben nur 1 Phase beinhaltet, also keine
                        'Bauvorhaben Ausbau, Bauvorhaben Ausbau 1, Bauvorhaben Ausbau 2 existieren!
                        '================================================================================================
                        '=================================================================================================
                        'Dies hat den Nachteil, das es immer nur einen Projektteil gibt (Ausbau)
                        '=================================================================================================
                        ' Ich suche nach der ersten Bauphase und setze danach alles bis zur letzten Bauphase.
                        '=================================================================================================
                        For Each X As Bauphase In AppSettings.ProjektÜbersichtBauphasen

                            ' The first phase with an equal URL wins. If no phase matches, the
                            ' method returns the literal "Reparatur" with pbolReparatur still
                            ' True.
                            If X.URL = strURL Then
                                strPrjNr = X.PrjNr
                                ' Overwrites the True set above with the phase's own flag, so a
                                ' matched phase that is not marked as repair resets it to False.
                                pbolReparatur = X.Reparatur
                                Exit For
                            End If

                        Next

                    End If
                End If


            Else

                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then

                    ' A slot spanning zero or several resources assigns nothing, so the method
                    ' returns Nothing. The Kolonnenplanung slot case below also assigns nothing.
                    If SelectedSlot.Resources.Count = 1 Then

                        ' Raises an InvalidCastException if the resource is not a
                        ' ProjektÜbersichtResource; that exception ends in the Catch below.
                        Dim dp As ProjektÜbersichtResource = CType(SelectedSlot.Resources.Item(0), ProjektÜbersichtResource)
                        strPrjNr = dp.ResourceName

                        If strPrjNr = "Reparatur" Then
                            pbolReparatur = True
                        End If
                    End If

                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then


                End If

            End If

            ' Nothing whenever none of the branches assigned strPrjNr.
            Return strPrjNr

        Catch ex As Exception
            ' The function has no Return after the message, so callers get Nothing after an error.
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.GetProjektNrFromScheduleView()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Gets a project number for an appointment URL from AppSettings.ProjektÜbersichtBauphasen, and
    ''' sets pbolReparatur from the same phase. When no phase matches, it warns the user and returns
    ''' Nothing with the flag untouched.
    ''' </summary>
    Private Function GetPrjNrFromAppointmentURL(pstrURL As String, Optional ByRef pbolReparatur As Boolean = False) As String
        Try


            Dim PrjNr As String
            ' List.Find returns the first match, or Nothing when no URL is equal, which is why the
            ' next line checks for Nothing.
            Dim Bauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(ds) (ds.URL = pstrURL))

            If Not IsNothing(Bauphase) Then

                pbolReparatur = Bauphase.Reparatur
                PrjNr = Bauphase.PrjNr
                Return PrjNr

            Else
                ' After this warning the function ends without a Return, so the result is Nothing.
                MessageBox.Show(Me, "Achtung: die URL ist nicht registriert.", "GetPrjNrFromAppointmentURL() konnte URL nicht finden.", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.GetPrjNrFromAppointmentURL()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function
    ''' <summary>
    ''' Performs the same URL lookup as GetPrjNrFromAppointmentURL but returns only the phase's
    ''' Reparatur flag. The result is False (the Boolean default) when the URL is unknown or an
    ''' exception occurs.
    ''' </summary>
    Private Function GetReparaturFromAppointmentURL(pstrURL As String) As Boolean
        Try
            Dim Bauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(ds) (ds.URL = pstrURL))

            If Not IsNothing(Bauphase) Then

                Return Bauphase.Reparatur


            Else
                MessageBox.Show(Me, "Achtung: die URL ist nicht registriert.", "GetReparaturFromAppointmentURL() konnte URL nicht finden.", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.GetReparaturFromAppointmentURL()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Creates a new document management instance, initializes it with the database server
    ''' credentials from AppSettings.DataAccess and the Windows user name, and reports success as
    ''' True. Failure is detected through LastError, not through an exception.
    ''' </summary>
    Private Function GetAccessWinArchivDMS() As Boolean
        '=================================='
        'Initialize Options
        '==================

        Try
            ' Clearing the old instance first means that if Create throws, AppSettings.DokuMan is
            ' left as Nothing and no stale instance remains.
            AppSettings.DokuMan = Nothing
            AppSettings.DokuMan = DokumentenmanagementFactory.Create()

            '==================================================================================================
            'Du kannst den Port auch per Teile der Datenbank bestimmen.
            '==================================================================================================
            AppSettings.DokuMan.Init(AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, Environment.UserName, 0, "WinPlaner")


            ' Init reports problems by filling LastError instead of throwing, so any non-empty
            ' text counts as failure.
            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                '===================================================================================================================
                'Wahrscheinlich wurden die falschen Informationen aus WinConfig oder WinJob exportiert oder WinArchivDMS ist nicht
                'korrekt installiert.
                '===================================================================================================================
                Dim strMsg As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                ' The short message is shown as the headline, and the full LastError text is
                ' placed in the expandable "Details" section.
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & AppSettings.DokuMan.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                Return False
            End If

            Return True

        Catch ex As Exception
            ' Exceptions from Create or Init end here, and the method returns False, the same
            ' result as a reported LastError.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the contents of stpWeather with one column per forecast entry, or with a single
    ''' placeholder when there is no data. It also stores the data in AppSettings.WetterDataContext
    ''' for other code to use.
    ''' </summary>
    Private Sub UIAktualisierenWetter(pWetterInfos As WetterInfos)

        Dim weatherGrid As Grid
        Dim txbDatum As TextBlock

        Dim brdrWeather As Border
        Dim txbWeather As TextBlock

        Dim txbTemperatur As TextBlock
        Dim txbNiederschlag As TextBlock

        Try

            ' A Nothing argument is replaced by an empty WetterInfos, so the context is never
            ' Nothing after this line and the check below only has to handle a missing or empty
            ' Liste.
            AppSettings.WetterDataContext = If(pWetterInfos, New WetterInfos())


            weatherGrid = New Grid()
            With stpWeather
                .Children.Clear()
            End With


            '===============================================================
            'Es exisitiert kein Projektstandort. Es wurde noch nciht editiert noch nachträglich Geocodiert.
            '===============================================================
            If IsNothing(AppSettings.WetterDataContext) OrElse IsNothing(AppSettings.WetterDataContext.Liste) OrElse AppSettings.WetterDataContext.Liste.Count = 0 Then

                ' Placeholder branch: an empty WetterInfos, or one whose Liste is Nothing or has
                ' no entries, shows the "na" icon together with a red notice.
                weatherGrid = New Grid() With {.Margin = New Thickness(5, 0, 0, 0)}

                ' This is a relative pack URI into the WinBZP assembly's resources, so it resolves
                ' only when that assembly contains the icon.
                Dim WetterIconServerFilePath As String = "/WinBZP;Component/Graphics/WeatherIcons/na.png"

                '' Vertikales Border für das Bild
                brdrWeather = New Border() With {
                        .Height = 48,
                        .Width = 48,
                        .Background = Brushes.SkyBlue
                     }

                Dim imgBrdrWeather As Image = New Image() With {
                    .Stretch = System.Windows.Media.Stretch.Uniform,
                    .Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(WetterIconServerFilePath, UriKind.Relative))
                    }
                brdrWeather.Child = imgBrdrWeather

                txbWeather = New TextBlock() With {
                        .Text = " es liegen keine Wetterinformationen vor!",
                    .Foreground = New SolidColorBrush(Colors.Red),
                    .Margin = New Thickness(5, 0, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }

                ' Two rows are used: the notice text goes in row 0 and the 48x48 icon goes below
                ' it in row 1.
                With weatherGrid
                    .RowDefinitions.Add(New RowDefinition())
                    .RowDefinitions.Add(New RowDefinition())
                End With

                Grid.SetRow(txbWeather, 0)
                Grid.SetRow(brdrWeather, 1)

                weatherGrid.Children.Add(txbWeather)
                weatherGrid.Children.Add(brdrWeather)

                stpWeather.Children.Add(weatherGrid)

            Else

                ' Each entry gets its own grid appended to stpWeather, so the columns appear in
                ' list order. For example, three entries give three columns side by side, assuming
                ' the panel stacks its children horizontally.
                For Each itmWeather In AppSettings.WetterDataContext.Liste
                    weatherGrid = New Grid() With {.Margin = New Thickness(5, 0, 0, 0)}


                    txbDatum = New TextBlock() With {
                            .Text = " " & itmWeather.Datum & " ",
                            .Margin = New Thickness(5, 3, 0, 0),
                            .VerticalAlignment = VerticalAlignment.Center,
                            .HorizontalAlignment = HorizontalAlignment.Center
                        }
                    ' Base folder for the icons; the converter below is given na.png from this
                    ' folder as its FallbackValue.
                    Dim WetterIconServerFilePath As String = "/WinBZP;Component/Graphics/WeatherIcons"

                    ' '' Vertikales Border für das Bild

                    Dim bVC As ByteArrayToImageConverter = New ByteArrayToImageConverter() With
                    {
                        .FallbackValue = New BitmapImage(New Uri($"{WetterIconServerFilePath}/na.png", UriKind.Relative))
                    }
                    ' Turns the entry's raw icon bytes into the bitmap shown in the 32x32 border.
                    ' The converter is called directly in code, with no binding, target type,
                    ' parameter or culture.
                    Dim bmap As BitmapImage = bVC.Convert(itmWeather.WetterIconData, Nothing, Nothing, Nothing)
                    brdrWeather = New Border() With {
                        .Height = 32,
                        .Width = 32,
                        .Background = Brushes.SkyBlue,
                        .Margin = New Thickness(5)
                    }

                    Dim imgBrdrWeather As Image = New Image() With {
                    .Stretch = System.Windows.Media.Stretch.Uniform,
                    .Source = bmap
                    }
                    brdrWeather.Child = imgBrdrWeather


                    ' The text rows use a top margin of -3, which pulls them closer to the icon
                    ' and to each other than the date row above.
                    txbWeather = New TextBlock() With {
                        .Text = " " & itmWeather.WetterText & " ",
                        .Margin = New Thickness(5, -3, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }

                    txbTemperatur = New TextBlock() With {
                        .Text = " " & itmWeather.Temperatur & " ",
                        .Margin = New Thickness(5, -3, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }

                    txbNiederschlag = New TextBlock() With {
                        .Text = " " & itmWeather.Niederschlag & " ",
                        .Margin = New Thickness(5, -3, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }
                    ' Five rows are needed, one for each element: date, icon, weather text,
                    ' temperature and precipitation, filled in that order by the SetRow calls
                    ' below.
                    With weatherGrid
                        .RowDefinitions.Add(New RowDefinition())
                        .RowDefinitions.Add(New RowDefinition())
                        .RowDefinitions.Add(New RowDefinition())
                        .RowDefinitions.Add(New RowDefinition())
                        .RowDefinitions.Add(New RowDefinition())
                    End With

                    Grid.SetRow(txbDatum, 0)
                    Grid.SetRow(brdrWeather, 1)
                    Grid.SetRow(txbWeather, 2)
                    Grid.SetRow(txbTemperatur, 3)
                    Grid.SetRow(txbNiederschlag, 4)

                    weatherGrid.Children.Add(txbDatum)
                    weatherGrid.Children.Add(brdrWeather)
                    weatherGrid.Children.Add(txbWeather)
                    weatherGrid.Children.Add(txbTemperatur)
                    weatherGrid.Children.Add(txbNiederschlag)

                    stpWeather.Children.Add(weatherGrid)

                Next
            End If


        Catch ex As Exception
            ' Because stpWeather was cleared at the start, an exception part-way through leaves
            ' only the columns that were built before the error.
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.UIAktualisierenWetter()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


#End Region

#Region " Weitere Routinen "

    ''' <summary>
    ''' Despite its name, this routine only clears the project number box and the four project text
    ''' fields; no AppSettings values are changed here.
    ''' </summary>
    Private Sub InitAppSettings()

        Try


            actbProjektNr.Text = String.Empty

            txbProjektKunde.Text = String.Empty
            txbProjektBezeichnung.Text = String.Empty
            txbProjektSuchbegriff.Text = String.Empty
            txbProjektTelefon.Text = String.Empty

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.InitAppSettings()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


#End Region

End Class
