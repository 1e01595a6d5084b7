' Builds what a week-planning schedule view displays: recurring weekend no-work slots and holiday
' slots, one "Projekt" resource type with a resource per project or job order, and appointments
' for planned project entries. The constructor runs the steps in a fixed order: it stores the
' inputs, creates the weekend slots, copies them into the special slots and appends holidays, then
' builds the resource type and the appointments. Resources and appointments are tied together by
' resource name. Plain projects use their project number, and job orders use their key with its
' one-letter prefix. Reading SpecialSlots attaches every known project number and job-order key to
' each slot. Exceptions are shown in a message box rather than passed on.
Imports System.Windows
Imports DataObjects
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls.ScheduleView

Namespace ViewModels
    ''' <summary>
    ''' Holds the collections for the week view. The constructor fills them all, and afterwards only
    ''' the slots behind SpecialSlots change, when that property is read.
    ''' </summary>
    Public Class ViewModelWochenplanungProjekt

        ''' <summary>
        ''' The control is only read for its CurrentDate, which decides the range of holidays
        ''' loaded.
        ''' </summary>
        Private _ScheduleControlWochenplan As Telerik.Windows.Controls.RadScheduleView
        ''' <summary>
        ''' Recurring no-work slots. The same slot objects are also the first items of
        ''' _specialSlots.
        ''' </summary>
        Private _WorkingHours As ObjectModel.ObservableCollection(Of Slot)
        ''' <summary>
        ''' Planned project entries, one appointment each. Entries flagged as job orders get an
        ''' appointment only when the display flag is set.
        ''' </summary>
        Private _Wochenplanung As List(Of DataObjectProjekt)
        ''' <summary>
        ''' Job orders whose AuftragKey has a one-character prefix, "R" marking a repair, followed
        ''' by the project number. The key is matched against appointment Urls and resource names.
        ''' </summary>
        Private _ArbAufTermine As List(Of ArbeitsauftragViewModel)


        '' Creating a collection with slots to display.
        Private _specialSlots As ObjectModel.ObservableCollection(Of Slot)
        ''' <summary>
        ''' Every read adds to every slot one "Projekt" resource for each entry in _Wochenplanung
        ''' and each job order not yet present, so the slots apply to every project row. This
        ''' includes the working-hours slots shared with _WorkingHours. Each name is added to a
        ''' slot only once, however often it occurs or the property is read.
        ''' </summary>
        Public Property SpecialSlots() As ObjectModel.ObservableCollection(Of Slot)
            Get
                For Each sl As Slot In _SpecialSlots

                    For Each dopt As DataObjectProjekt In _Wochenplanung
                        If Not sl.Resources.Any(Function(r) r.ResourceName = dopt.PrjNr AndAlso r.ResourceType = "Projekt") Then
                            sl.Resources.Add(New Telerik.Windows.Controls.Resource(dopt.PrjNr, "Projekt"))
                        End If
                    Next

                    ' Keys of all job orders are added here even when the constructor was told not
                    ' to display job orders.
                    For Each arbAuftrag As ArbeitsauftragViewModel In _ArbAufTermine
                        If Not sl.Resources.Any(Function(r) r.ResourceName = arbAuftrag.AuftragKey AndAlso r.ResourceType = "Projekt") Then
                            sl.Resources.Add(New Telerik.Windows.Controls.Resource(arbAuftrag.AuftragKey, "Projekt"))
                        End If
                    Next
                Next

                ' The same collection is returned on every read, and the resources are added to
                ' its slots in place.
                Return _SpecialSlots
            End Get
            Set(ByVal Value As ObjectModel.ObservableCollection(Of Slot))
                ' Later reads also add the project resources to the slots of a collection set
                ' here.
                _specialSlots = Value
            End Set
        End Property

        'Creating the appointments to display.
        Private _appointments As ObjectModel.ObservableCollection(Of Appointment)
        ''' <summary>
        ''' Filled once by SetAppointmentsWochenPlanung during construction; a set replaces the
        ''' whole collection.
        ''' </summary>
        Public Property Appointments() As ObjectModel.ObservableCollection(Of Appointment)
            Get
                Return _Appointments
            End Get
            Set(ByVal Value As ObjectModel.ObservableCollection(Of Appointment))
                _appointments = Value
            End Set
        End Property

        'Subscribing the resources to the appointments.
        Private Shared _ResourcesTypes As ObjectModel.ObservableCollection(Of Telerik.Windows.Controls.ResourceType)
        ''' <summary>
        ''' Shared across all instances, so each construction overwrites the resource types that
        ''' every other instance returns.
        ''' </summary>
        Public Shared Property ResourcesTypes() As ObjectModel.ObservableCollection(Of Telerik.Windows.Controls.ResourceType)
            Get
                Return _ResourcesTypes
            End Get
            Set(ByVal value As ObjectModel.ObservableCollection(Of Telerik.Windows.Controls.ResourceType))
                _ResourcesTypes = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a single "Projekt" resource type whose resource names are the ones appointments
        ''' refer to. Plain projects from _Wochenplanung come first, and job orders from
        ''' _ArbAufTermine follow only when pbolDisplayArbAuftraege is True. On an exception the
        ''' message is shown and the function ends without a Return, so it yields Nothing and
        ''' ResourcesTypes becomes Nothing.
        ''' </summary>
        Private Function GenerateResourceTypesWochenPlanung(pbolDisplayArbAuftraege As Boolean) As ObjectModel.ObservableCollection(Of Telerik.Windows.Controls.ResourceType)
            Try
                Dim resTypes As New ObjectModel.ObservableCollection(Of Telerik.Windows.Controls.ResourceType)

                Dim projResourceType As New Telerik.Windows.Controls.ResourceType("Projekt")

                ' Sorting descending on the Boolean key puts True above False, so "99999999" comes
                ' first and the rest follow by PrjNr as strings. For example "20", "99999999",
                ' "10" become "99999999", "10", "20".
                Dim projekteList As List(Of DataObjectProjekt) = (From f As DataObjectProJekt In _Wochenplanung Order By f.PrjNr = "99999999" Descending, f.PrjNr).ToList()
                For Each pr As DataObjectProjekt In projekteList
                    ' Entries of _Wochenplanung flagged as job orders get no resource here;
                    ' job-order resources come only from _ArbAufTermine below.
                    If pr.Arbeitsauftrag = False Then
                        ' Duplicate project numbers yield one resource, and the first one in
                        ' sorted order supplies Suchbegriff, Kunde and Reparatur.
                        If IsNothing(CType(projResourceType.Resources.FirstOrDefault(Function(f) f.ResourceName = pr.PrjNr), ProjektResource)) Then
                            projResourceType.Resources.Add(New ProjektResource With {
                                                           .ResourceName = pr.PrjNr,
                                                           .Suchbegriff = pr.Suchbegriff,
                                                           .Kunde = pr.Kunde,
                                                           .DisplayName = If(pr.PrjNr = "99999999", "Standardprojekt", pr.PrjNr),
                                                           .PrjNr = pr.PrjNr,
                                                           .Reparatur = pr.Reparatur,
                                                           .Arbeitsauftrag = False
                                                           })
                        End If
                    End If
                Next

                If pbolDisplayArbAuftraege Then
                    For Each au As ArbeitsauftragViewModel In _ArbAufTermine
                        ' The first character marks a repair and the rest is the project number.
                        ' "R123" gives a repair of "123", and "P123" a non-repair of "123". An
                        ' empty key makes Substring throw, which the Catch reports.
                        Dim reparatur As Boolean = au.AuftragKey.StartsWith("R")
                        Dim projekt As String = au.AuftragKey.Substring(1)
                        Dim doZusatz As String = String.Empty
                        ' A missing or empty Schlagworte leaves the search text as an empty string
                        ' rather than Nothing.
                        If Not String.IsNullOrEmpty(au.Dokument.Schlagworte) Then
                            doZusatz = au.Dokument.Schlagworte
                        End If

                        ' The full key, prefix included, is the resource name, matching the
                        ' resource that SetAppointmentsWochenPlanung puts on job-order
                        ' appointments.
                        If IsNothing(CType(projResourceType.Resources.FirstOrDefault(Function(f) f.ResourceName = au.AuftragKey), ProjektResource)) Then
                            projResourceType.Resources.Add(New ProjektResource With {
                                                           .ResourceName = au.AuftragKey,
                                                           .Suchbegriff = doZusatz,
                                                           .Kunde = String.Empty,
                                                           .DisplayName = projekt & " [Arbeitsauftrag]",
                                                           .PrjNr = projekt,
                                                           .Reparatur = reparatur,
                                                           .Arbeitsauftrag = True
                                                           })
                        End If
                    Next
                End If

                resTypes.Add(projResourceType)

                Return resTypes

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Function


        'Defining the special slots.
        Public Sub New(pradSchedWochenplan As Telerik.Windows.Controls.RadScheduleView,
                       pWochenplanung As List(Of DataObjectProjekt),
                       pArbAufTermine As List(Of ArbeitsauftragViewModel),
                       Optional pbolDisplayArbAuftraege As Boolean = False)
            ' Order matters here. _WorkingHours must exist before UpdateWorkingHours clears it,
            ' and the special slots copy the working hours before holidays are appended. The
            ' control must also be stored before SetSpecialSlotsFeiertage reads its CurrentDate.
            Try
                _ScheduleControlWochenplan = pradSchedWochenplan
                _Wochenplanung = pWochenplanung
                _ArbAufTermine = pArbAufTermine

                _WorkingHours = New ObjectModel.ObservableCollection(Of Slot)
                UpdateWorkingHours()
                ' The new collection holds the same slot objects as _WorkingHours, so resources
                ' that the SpecialSlots getter adds reach those slots too. Holidays are appended
                ' only to this collection.
                _SpecialSlots = New ObjectModel.ObservableCollection(Of Slot)(_WorkingHours)
                SetSpecialSlotsFeiertage()

                ' 0. Appointments initialisieren
                _Appointments = New ObjectModel.ObservableCollection(Of Appointment)
                ' 1. Für jede Projektnummer bzw. Arbeitsauftrag einen Filter vorbereiten bzw. als Objekt hinzufügen
                _ResourcesTypes = GenerateResourceTypesWochenPlanung(pbolDisplayArbAuftraege)

                ' 2. Für jeden Tag und jedes Projekt bzw. Arbeitsauftrag (abhängig vom Projektstatus) einen Termin eintragen
                SetAppointmentsWochenPlanung(pbolDisplayArbAuftraege)

            Catch ex As Exception
                ' An exception in any step lands here and skips the steps after it, so collections
                ' those steps would have set can stay Nothing.
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub SetSpecialSlotsFeiertage()
            Try
                ' Holidays from the year before CurrentDate's year through the year after are
                ' added, so a week spanning New Year also gets the other year's holidays.
                Dim jahr As Integer = DatePart(DateInterval.Year, _ScheduleControlWochenplan.CurrentDate)
                ' Holidays are loaded once at construction, so moving the view's CurrentDate later
                ' does not reload them.
                Dim dtFT As List(Of DataObjectFeiertag) = AppSettings.Feiertage.FindAll(Function(f) f.Datum >= New Date(jahr - 1, 1, 1) And f.Datum <= New Date(jahr + 1, 12, 31))
                For Each ft As DataObjectFeiertag In dtFT
                    ' die Felder "EndTime" und "StartTIme" können auch weggelassen werden, dann beinhaltet der Slot die gesamte Zeitspanne
                    ' für diesen Design-Workaround bis zum Fix des Bugs muss allerdings das Ende jeweils bis 00:00 des nächsten Tages verlängert werden 
                    _SpecialSlots.Add(CreateSpecialSlotFeiertag(ft.Datum, DateAdd(DateInterval.Day, 1, ft.Datum)))
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Builds one appointment per eligible entry of _Wochenplanung on the day of its PrjStart.
        ''' When job orders are displayed, it also adds one all-day appointment for each job order
        ''' that has no appointment with the same key on its date. Subject carries a compact
        ''' listing, and Body a longer one with the role names spelled out.
        ''' </summary>
        Private Sub SetAppointmentsWochenPlanung(pbolDisplayArbAuftraege As Boolean)

            Dim colcon As New System.Windows.Media.BrushConverter()
            ' Project entries and job orders get different category brushes, applied further down.
            Dim brushProjekt As System.Windows.Media.Brush = colcon.ConvertFromString("#FFC6D9F1")
            Dim brushArbeitsauftrag As System.Windows.Media.Brush = colcon.ConvertFromString("#f5fffa")

            Dim converter As New System.Windows.Media.ColorConverter()
            Dim c As System.Windows.Media.Color = CType(
                System.Windows.Media.ColorConverter.ConvertFromString("#FFC6D9F1"),
                Global.System.Windows.Media.Color)

            Dim gstop1 As New System.Windows.Media.GradientStop(c, 0.0)
            Dim lgBrush As New System.Windows.Media.LinearGradientBrush()

            ' gradient Color 1st step (0.0)
            lgBrush.GradientStops.Add(gstop1)

            'build second step gradient color by multiplying each component by 0.8
            Dim gstop2 As New System.Windows.Media.GradientStop(
                System.Windows.Media.Color.FromArgb(150, CByte(c.R * 0.8), CByte(c.G * 0.8), CByte(c.B * 0.8)), 1)
            lgBrush.GradientStops.Add(gstop2)

            ' 2. Für jeden Tag und jedes Projekt bzw. Arbeitsauftrag (abhängig vom Projektstatus) einen Termin eintragen
            For Each dopt As DataObjectProjekt In _Wochenplanung

                ' Plain project entries always get an appointment; entries flagged as job orders
                ' get one only when the display flag is set.
                If dopt.Arbeitsauftrag = False OrElse pbolDisplayArbAuftraege = True Then

                    Dim projektEntry As New Appointment
                    ' Both names point to the same appointment, so clearing projektTermin at the
                    ' end of the loop leaves the added appointment untouched.
                    Dim projektTermin = projektEntry

                    Dim strBodyBL As String = String.Empty
                    Dim strBodyPL As String = String.Empty

                    Dim plVormittag As Boolean = False
                    Dim plNachmittag As Boolean = False
                    ' Positions are counted by type for the first Subject line, BL and TL
                    ' included.
                    Dim intAnzMitarbeiter As Integer = dopt.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter).Count
                    Dim intAnzFahrzeuge As Integer = dopt.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Fahrzeug).Count
                    Dim intAnzGeräte As Integer = dopt.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Maschine).Count

                    Dim dtPrjStart As Date = dopt.PrjStart
                    Dim index As Integer = 0
                    Dim indexZusatz As Integer = 0

                    Dim strBL_TL_Zusatztext As String = String.Empty

                    ' For example, 3 employees, 0 vehicles and 1 machine give "3 Mitarb., 1
                    ' Gerät". Counts of 0, 2 and 0 give "keine Mitarb., 2 Fahrz., ".
                    strBodyBL = (If(intAnzMitarbeiter = 0, "keine", intAnzMitarbeiter.ToString) & " Mitarb., ")
                    strBodyBL &= (If(intAnzFahrzeuge = 0, String.Empty, intAnzFahrzeuge.ToString & " Fahrz., "))
                    strBodyBL &= (If(intAnzGeräte <> 0, intAnzGeräte.ToString & If(intAnzGeräte = 1, " Gerät", " Geräte"), String.Empty))
                    strBodyBL &= vbCrLf

                    ' BL ermitteln
                    Dim dopBL As DataObjectProjektPosition = dopt.ItemsSource.Find(Function(f) f.BL = True)
                    ' Find returns the first flagged position, so at most one BL is listed, and it
                    ' takes number 1.
                    Dim strNummerBL As String = String.Empty

                    If Not IsNothing(dopBL) Then
                        strNummerBL = dopBL.Nummer

                        index += 1
                        ' Hours are shown only when positive, formatted via StundenHHMM.
                        strBL_TL_Zusatztext = If(dopBL.Stunden > 0, " (" & dopBL.StundenHHMM & " Std.)", String.Empty)
                        strBodyBL &= index.ToString & ". " & dopBL.Name & strBL_TL_Zusatztext & " (BL)" & vbCrLf
                        strBodyPL &= index.ToString & ". " & dopBL.Name & strBL_TL_Zusatztext & " (Bauleiter)" & vbCrLf
                    End If

                    ' TL ermitteln
                    Dim dopTL As DataObjectProjektPosition = dopt.ItemsSource.Find(Function(f) f.TL = True)

                    If Not IsNothing(dopTL) Then
                        ' BL and TL count as the same person when their Nummer matches. In that
                        ' case no second numbered line is written and the existing role tag is
                        ' widened. Neither text starts with the tag, so IndexOf is above zero
                        ' whenever the tag is present.
                        If dopTL.Nummer = strNummerBL Then
                            ' wenn TL = BL, dann die Zusatzinfo (BL) durch (BL+TL) ersetzen
                            If strBodyBL.IndexOf("(BL)", 0) > 0 Then
                                strBodyBL = strBodyBL.Replace("(BL)", "(BL+TL)")
                            End If
                            If strBodyPL.IndexOf("(Bauleiter)", 0) > 0 Then
                                strBodyPL = strBodyPL.Replace("(Bauleiter)", "(Bauleiter und techn. Leiter )")
                            End If
                        Else
                            ' A distinct TL continues the shared numbering, for example BL as 1
                            ' and TL as 2.
                            index += 1
                            strBL_TL_Zusatztext = If(dopTL.Stunden > 0, " (" & dopTL.StundenHHMM & " Std.)", String.Empty)
                            strBodyBL &= index.ToString & ". " & dopTL.Name & strBL_TL_Zusatztext & " (TL)" & vbCrLf
                            strBodyPL &= index.ToString & ". " & dopTL.Name & strBL_TL_Zusatztext & " (techn. Leiter)" & vbCrLf
                        End If
                    End If

                    Dim jPosMA As String = String.Empty
                    Dim jPosFZGG As String = String.Empty

                    ' alle anderen Einträge
                    For Each dopPos As DataObjectProjektPosition In dopt.ItemsSource
                        ' BL and TL positions are left out here because they were already listed
                        ' above.
                        If Not dopPos.BL And Not dopPos.TL And dopPos.Typ = Settings.PositionTyp.Mitarbeiter Then
                            ' Mitarbeiter, BL und TL raus
                            strBL_TL_Zusatztext = If(dopPos.Stunden > 0, " (" & dopPos.StundenHHMM & " Std.)", String.Empty)
                            ' A half-day note is added only when exactly one of VM and NM is set;
                            ' both or neither add nothing.
                            If dopPos.VM And Not dopPos.NM Then
                                strBL_TL_Zusatztext &= " (Vormittag)"
                            ElseIf Not dopPos.VM And dopPos.NM Then
                                strBL_TL_Zusatztext &= " (Nachmittag)"
                            End If

                            ' Positions of the project "99999999" show a non-empty
                            ' StdPrjBezeichnung in brackets.
                            If dopPos.PrjNr = "99999999" AndAlso dopPos.StdPrjBezeichnung <> String.Empty Then
                                strBL_TL_Zusatztext &= " [" & dopPos.StdPrjBezeichnung & "]"
                            End If

                            index += 1
                            jPosMA &= (index.ToString & ". " & dopPos.Name & strBL_TL_Zusatztext & vbCrLf)

                            strBodyPL &= (index.ToString & ". " & dopPos.Name & strBL_TL_Zusatztext & vbCrLf)

                        ElseIf dopPos.Typ > 0 Then
                            ' Fahrzeuge und Geräte
                            strBL_TL_Zusatztext = String.Empty

                            If dopPos.PrjNr = "99999999" AndAlso dopPos.StdPrjBezeichnung <> String.Empty Then
                                strBL_TL_Zusatztext &= " [" & dopPos.StdPrjBezeichnung & "]"
                            End If

                            ' This list gets only positions that are not plain employees and whose
                            ' Typ is above zero.
                            indexZusatz += 1
                            jPosFZGG &= (indexZusatz.ToString & ". " & dopPos.Name & strBL_TL_Zusatztext & vbCrLf)
                        End If

                        ' The VM and NM flags of every position, whatever its type, decide the
                        ' appointment's half-day span below.
                        If dopPos.VM Then
                            plVormittag = True
                        End If

                        If dopPos.NM Then
                            plNachmittag = True
                        End If
                    Next

                    ' With no positions, or none flagged, the flags are still False, so the
                    ' appointment spans the whole day.
                    If Not plVormittag And Not plNachmittag Then
                        ' Keine Zuordnung vorhanden => Termin über den ganzen Tag generieren
                        plVormittag = True
                        plNachmittag = True
                    End If

                    ' The "Mitarbeiter:" header goes in front of the whole Body, BL and TL lines
                    ' included, and only when at least one other employee is listed.
                    If Not String.IsNullOrEmpty(jPosMA) Then
                        strBodyBL &= jPosMA & vbCrLf
                        strBodyPL = "Mitarbeiter: " & vbCrLf & strBodyPL & vbCrLf
                    End If

                    ' Vehicles and machines go to Subject as a plain list and to Body under their
                    ' own header.
                    If Not String.IsNullOrEmpty(jPosFZGG) Then
                        strBodyBL &= jPosFZGG & vbCrLf
                        strBodyPL &= ("Fahrzeuge, Geräte: " & vbCrLf & jPosFZGG & vbCrLf)
                    End If


                    projektTermin.Body = strBodyPL
                    projektTermin.Subject = strBodyBL
                    projektTermin.Importance = Importance.None
                    ' The Url has the same form as a job order's AuftragKey, for example "R123",
                    ' and the job-order pass below matches on it.
                    projektTermin.Url = If(dopt.Reparatur, "R", "P") & dopt.PrjNr
                    projektTermin.IsAllDayEvent = False

                    ' Morning only gives 00:00 to 11:59, afternoon only gives 12:00 to 23:59, and
                    ' both give 00:00 to 23:59. The day is always the calendar day of PrjStart,
                    ' with its time of day dropped.
                    If plVormittag Then
                        projektTermin.Start = New Date(DatePart(DateInterval.Year, dtPrjStart), DatePart(DateInterval.Month, dtPrjStart), DatePart(DateInterval.Day, dtPrjStart), 0, 0, 0)
                    Else
                        projektTermin.Start = New Date(DatePart(DateInterval.Year, dtPrjStart), DatePart(DateInterval.Month, dtPrjStart), DatePart(DateInterval.Day, dtPrjStart), 12, 0, 0)
                    End If

                    If plNachmittag Then
                        projektTermin.End = New Date(DatePart(DateInterval.Year, dtPrjStart), DatePart(DateInterval.Month, dtPrjStart), DatePart(DateInterval.Day, dtPrjStart), 23, 59, 0)
                    Else
                        projektTermin.End = New Date(DatePart(DateInterval.Year, dtPrjStart), DatePart(DateInterval.Month, dtPrjStart), DatePart(DateInterval.Day, dtPrjStart), 11, 59, 0)
                    End If

                    ' Job-order entries use the job-order brush and are marked tentative; plain
                    ' projects get the project brush and no time marker.
                    If dopt.Arbeitsauftrag = True Then
                        projektTermin.Category = New Telerik.Windows.Controls.Category With {.CategoryBrush = brushArbeitsauftrag}
                        projektTermin.TimeMarker = Telerik.Windows.Controls.TimeMarker.Tentative
                    Else
                        projektTermin.Category = New Telerik.Windows.Controls.Category With {.CategoryBrush = brushProjekt}
                        projektTermin.TimeMarker = Nothing
                    End If

                    ' Location holds only the repair or project letter, while the unplanned job
                    ' orders added below use "A".
                    projektTermin.Location = If(dopt.Reparatur, "R", "P")

                    ' A repair job order "123" becomes "R123", matching the resource built from
                    ' AuftragKey. Plain projects keep the bare number, matching their own
                    ' resources.
                    Dim projektnummer As String = If(dopt.Arbeitsauftrag, If(dopt.Reparatur, "R", "P") & dopt.PrjNr, dopt.PrjNr)

                    ' jedes Projekt bzw. jeder Arbeitsauftrag bekommt eine als ID die Projektnummer (Arbeitsauftraege mit "P" bzw. bei Reparatur "R" davor) 
                    projektTermin.Resources.Add(New ProjektResource With {
                                                .DisplayName = dopt.PrjNr,
                                                .ResourceName = projektnummer,
                                                .ResourceType = "Projekt",
                                                .PrjNr = dopt.PrjNr,
                                                .Reparatur = dopt.Reparatur,
                                                .Suchbegriff = dopt.Suchbegriff,
                                                .Arbeitsauftrag = dopt.Arbeitsauftrag
                                                })


                    ' Termin abliefern:
                    _Appointments.Add(projektEntry)

                    projektTermin = Nothing
                End If
            Next

            ' jetzt nun sind alle Projekt-Termine erstellt

            ' alle nicht verplanten Arbeitsaufträge ergänzen:
            If pbolDisplayArbAuftraege Then
                For Each arb As ArbeitsauftragViewModel In _ArbAufTermine
                    ' Termin exitiert?
                    If IsNothing(_Appointments.FirstOrDefault(Function(f) f.Url = arb.AuftragKey And f.Start.Date = arb.Datum.Value.Date)) Then
                        ' erstelle als erste Option einen Termin über den gesamten Arbeitstag, damit Mitarbeiter, die diese Baustelle bereits mit einem Projekt verplant wurden auf Urlaub Krank- oder Ruhetag erhalten

                        Dim arbAuftragTermin As New Appointment
                        Dim arbAuftragTerminEntry = arbAuftragTermin

                        Dim strBodyBL As String = String.Empty
                        Dim strBodyPL As String = String.Empty

                        ' Subject is "Arbeitsauftrag: " with the key, followed by the keywords on
                        ' the next line; Body stays empty.
                        strBodyBL = "Arbeitsauftrag: " & arb.AuftragKey & vbCrLf & arb.Dokument.Schlagworte


                        arbAuftragTerminEntry.Body = strBodyPL
                        arbAuftragTerminEntry.Subject = strBodyBL
                        arbAuftragTerminEntry.Importance = Importance.None
                        arbAuftragTerminEntry.Url = arb.AuftragKey
                        arbAuftragTerminEntry.IsAllDayEvent = False

                        ' The appointment spans the whole calendar day of Datum, 00:00 to 23:59,
                        ' whatever its time of day.
                        arbAuftragTermin.Start = New Date(DatePart(DateInterval.Year, arb.Datum.Value), DatePart(DateInterval.Month, arb.Datum.Value), DatePart(DateInterval.Day, arb.Datum.Value), 0, 0, 0)
                        arbAuftragTermin.End = New Date(DatePart(DateInterval.Year, arb.Datum.Value), DatePart(DateInterval.Month, arb.Datum.Value), DatePart(DateInterval.Day, arb.Datum.Value), 23, 59, 0)

                        arbAuftragTerminEntry.Category = New Telerik.Windows.Controls.Category With {.CategoryBrush = brushArbeitsauftrag}
                        arbAuftragTerminEntry.TimeMarker = Telerik.Windows.Controls.TimeMarker.Tentative

                        arbAuftragTerminEntry.Location = "A"

                        ' jedes Projekt bzw. jeder Arbeitsauftrag bekommt eine als ID die Projektnummer (Arbeitsauftraege mit "P" davor) 
                        arbAuftragTerminEntry.Resources.Add(New ProjektResource With {
                                                           .DisplayName = arb.AuftragKey,
                                                           .ResourceName = arb.AuftragKey,
                                                           .ResourceType = "Projekt",
                                                           .PrjNr = arb.AuftragKey,
                                                           .Reparatur = False,
                                                           .Suchbegriff = arb.Dokument.Schlagworte,
                                                           .Arbeitsauftrag = True
                                                           })


                        ' Termin abliefern:
                        _Appointments.Add(arbAuftragTermin)

                    End If
                Next

            End If


        End Sub

        'Creating the working hours.
        Private Sub UpdateWorkingHours()
            ' Only the time of day and the distances are used. Each weekend slot starts at
            ' 23:59:59 and ends at midnight two or three days after the start date, so it lasts
            ' one day and one second or two days and one second.
            Dim startTime As DateTime = New DateTime(2011, 1, 1, 0, 0, 0)
            Dim endTime As DateTime = New DateTime(2011, 1, 1, 23, 59, 59)

            Try
                ' Evtl. die vorhandenen Slots löschen, bevor neue erzeugt werden
                _WorkingHours.Clear()

                ' With Saturday as a working day the slot recurs each Saturday and so covers
                ' Sunday. Otherwise it recurs each Friday and covers Saturday and Sunday.
                If My.Settings.SamstagArbeitstag Then
                    _WorkingHours.Add(New NoWorkSlotProjektPlanung(endTime, startTime.AddDays(2)) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
                Else
                    _WorkingHours.Add(New NoWorkSlotProjektPlanung(endTime, startTime.AddDays(3)) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        'Creating the Standard special slots.
        Private Function CreateSpecialSlotFeiertag(pdatStart As Date, pdatEnde As Date) As Slot
            ' Holiday slots stay editable, and the end given by SetSpecialSlotsFeiertage reaches
            ' midnight of the next day.
            Dim feiertagSlot As New Slot With {
                        .Start = pdatStart,
                        .End = pdatEnde,
                        .IsReadOnly = False
                        }
            ' This first resource is built from the type name "Projekt" alone; the per-project
            ' resources are added when SpecialSlots is read.
            feiertagSlot.Resources.Add(New Telerik.Windows.Controls.Resource("Projekt"))
            Return feiertagSlot
        End Function


    End Class
End Namespace
