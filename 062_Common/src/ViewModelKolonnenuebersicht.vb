' Builds the data a Telerik schedule view needs for an overview of work crews (Kolonnen). It
' produces one resource type with a row per crew plus an unassigned row, all-day appointments from
' construction phases and, when WinGALLENEX is licensed, from work order dates, and special slots
' for weekends and holidays. The constructor fills these in a fixed order: the recurring weekend
' slot, then the special slots copied from it plus one per holiday, then the resource types, and
' last the appointments. Rows are matched by resource name, so an appointment with an empty crew
' name lands in the unassigned row. Most steps catch their own exceptions and report them through
' the shared error message box instead of rethrowing.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Common.VB
Imports Common.VB.Data.Interfaces
Imports Common.VB.Data.Entities
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports CommonPlanBZP

Public Class ViewModelKolonnenÜbersicht

    Private m_groupFilter As Func(Of Object, Boolean)
    ''' <summary>
    ''' Shared across all instances. Each new view model overwrites it with freshly built resource
    ''' types, so the last constructed instance decides what this property returns.
    ''' </summary>
    Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)
    Private _Appointments As ObservableCollection(Of KolonnenÜbersichtAppointment)

    ''' <summary>
    ''' Holds the recurring weekend slot built by UpdateWorkingHours. In this class it is only read
    ''' to seed _SpecialSlots.
    ''' </summary>
    Private _WorkingHours As ObservableCollection(Of Slot)
    ''' <summary>
    ''' Weekend slot plus one slot per holiday. The getter below extends their resources before
    ''' handing them out.
    ''' </summary>
    Private _SpecialSlots As ObservableCollection(Of Slot)

    Public Property Appointments() As ObservableCollection(Of KolonnenÜbersichtAppointment)
        Get
            Return _Appointments
        End Get
        Set(ByVal value As ObservableCollection(Of KolonnenÜbersichtAppointment))
            _Appointments = value
        End Set
    End Property

    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            ' Every read attaches a resource for each crew and one for the unassigned row to each
            ' slot, so a slot applies to all rows. Crews added to AppSettings.Kolonnen later are
            ' picked up on the next read. The Any checks keep repeated reads from adding
            ' duplicates.
            For Each aktSlot As Slot In Me._SpecialSlots
                For Each aktKolonne As DataObjects.Kolonne In AppSettings.Kolonnen
                    If Not aktSlot.Resources.Any(Function(r) r.ResourceName = aktKolonne.Bezeichnung AndAlso r.ResourceType = "Kolonne") Then aktSlot.Resources.Add(New Resource(aktKolonne.Bezeichnung, "Kolonne"))
                Next aktKolonne
                If Not aktSlot.Resources.Any(Function(r) r.ResourceName = "" AndAlso r.ResourceType = "Kolonne") Then aktSlot.Resources.Add(New Resource("", "Kolonne"))
            Next aktSlot
            Return Me._SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Slot))
            Me._SpecialSlots = value
        End Set
    End Property

    Public Shared Property ResourcesTypes() As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypes
        End Get
        Set(ByVal value As ObservableCollection(Of ResourceType))
            _ResourcesTypes = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a single resource type named Kolonne with one resource per crew, in
    ''' AppSettings.Kolonnen order, followed by the unassigned resource. On any exception it shows
    ''' the error and returns Nothing.
    ''' </summary>
    Private Function GenerateResourceTypesKolonnenÜbersicht() As ObservableCollection(Of ResourceType)
        Dim returnED As New ObservableCollection(Of ResourceType)
        Dim kolonneResourceType As New ResourceType("Kolonne")

        Try

            For Each aktKolonne As Kolonne In AppSettings.Kolonnen
                Dim ausstattungText As String = String.Empty

                Dim listMitarbeiter As List(Of DataObjects.KolonneMitarbeiter) = AppSettings.KolonnenMitarbeiter.FindAll(Function(fc As DataObjects.KolonneMitarbeiter) fc.KO_Index = aktKolonne.KO_Index)
                ' MitarbeiterInfo for a crew with members A and B becomes the heading line
                ' followed by "1. A" and "2. B", each ending in a line break. A crew without
                ' members gets only the warning text.
                If listMitarbeiter.Count = 0 Then
                    ausstattungText = "keine Mitarbeiter zugeordnet!"
                Else
                    ausstattungText = "Mitarbeiter der Kolonne " & aktKolonne.Bezeichnung & ":" & vbCrLf
                    Dim i As Integer = 1
                    For Each aktMitarbeiter As DataObjects.KolonneMitarbeiter In listMitarbeiter
                        ausstattungText &= i.ToString & ". " & aktMitarbeiter.Name1 & vbCrLf
                        i += 1
                    Next aktMitarbeiter
                End If

                kolonneResourceType.Resources.Add(New KolonneÜbersichtResource With {.ResourceName = aktKolonne.Bezeichnung, .DisplayName = aktKolonne.Bezeichnung, .KO_Index = aktKolonne.KO_Index, .MitarbeiterInfo = ausstattungText})
            Next aktKolonne

            ' The empty ResourceName matches appointments that SetAppointments give an empty crew
            ' name: phases without a resolvable crew and all work order dates. KO_Index 0 marks it
            ' as no crew.
            kolonneResourceType.Resources.Add(New KolonneÜbersichtResource With {.ResourceName = "", .DisplayName = "ohne Zuordnung", .KO_Index = 0, .MitarbeiterInfo = String.Empty})

            returnED.Add(kolonneResourceType)

            Return returnED

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Return Nothing

    End Function

    Public Sub New(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), Optional ByVal pstrDefaultProjekt As String = "")
        Try

            ' _WorkingHours must be filled before _SpecialSlots is created from it. The new
            ' collection takes the items present at that moment, so later changes to _WorkingHours
            ' do not reach it.
            Me._WorkingHours = New ObservableCollection(Of Slot)
            Me.UpdateWorkingHours()
            Me._SpecialSlots = New ObservableCollection(Of Slot)(Me._WorkingHours)
            Me.SetSpecialSlotsFeiertage()

            Me._Appointments = New ObservableCollection(Of KolonnenÜbersichtAppointment)()

            _ResourcesTypes = GenerateResourceTypesKolonnenÜbersicht()
            Me.SetAppointments(pBauphasen, pstrDefaultProjekt)

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub SetSpecialSlotsFeiertage()
        Try
            For Each aktFeiertag As CommonPlanBZP.DataObjects.DataObjectFeiertag In AppSettings.Feiertage
                ' Each holiday slot runs from Datum to exactly one day later. A holiday dated at
                ' midnight therefore covers that calendar day.
                Me._SpecialSlots.Add(Me.CreateSpecialSlotFeiertag(aktFeiertag.Datum, DateAdd(DateInterval.Day, 1, aktFeiertag.Datum)))
            Next aktFeiertag
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime) As Slot
        Dim specialSlot As Slot = New Slot With {.Start = pdatStart, .End = pdatEnde, .IsReadOnly = False}
        specialSlot.Resources.Add(New Resource("Kolonne"))
        Return specialSlot
    End Function

    Private Sub SetAppointments(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), Optional ByVal pstrDefaultProjekt As String = "")
        Try
            Dim strGUID As New List(Of String)
            Dim background As New List(Of Brush)
            Dim stdBrush As Brush
            For Each BauphasenDB As CommonPlanBZP.DataObjects.Bauphase In pBauphasen
                Dim strProjektbezeichnung As String = String.Empty
                ' The search term comes from the project selection entry with the same project
                ' number and repair flag. Without a match it stays empty, and the subject and body
                ' then end in a bare line break after the project number.
                Dim oProjektAuswahl As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(fc As DataObjects.ProjektAuswahl) fc.PrjNr = BauphasenDB.PrjNr And fc.Reparatur = BauphasenDB.Reparatur)
                If Not IsNothing(oProjektAuswahl) Then strProjektbezeichnung = oProjektAuswahl.Suchbegriff
                Dim app As New KolonnenÜbersichtAppointment

                app.PrjAktiviert = BauphasenDB.PrjAktiviert
                ' A company setting decides whether the visible subject also shows the search
                ' term. The body always carries both and appends the remark only when one exists.
                If AppSettings.EinstellungenFirma.AnsichtKolonnenplanungSuchbegriff Then
                    app.Subject = BauphasenDB.PrjNr & vbNewLine & strProjektbezeichnung
                Else
                    app.Subject = BauphasenDB.PrjNr
                End If
                app.Body = BauphasenDB.PrjNr & vbNewLine & strProjektbezeichnung
                If Not String.IsNullOrEmpty(BauphasenDB.Bemerkung) Then
                    app.Body &= vbNewLine & "Bemerkung: " & BauphasenDB.Bemerkung
                End If
                app.Importance = Importance.None
                ' Phases with a predecessor phase get the Busy time marker. All others keep no
                ' marker.
                If BauphasenDB.VorgängerBauphase > 0 Then
                    app.TimeMarker = TimeMarker.Busy
                End If
                If Not String.IsNullOrEmpty(BauphasenDB.UnterbrechungGUID) Then
                    Dim indexGUID As Integer = strGUID.IndexOf(BauphasenDB.UnterbrechungGUID)
                    If indexGUID >= 0 Then
                        stdBrush = background(indexGUID)
                    Else
                        strGUID.Add(BauphasenDB.UnterbrechungGUID)
                        background.Add(stdBrush)
                    End If
                End If
                ' Start is the start date at 00:00 and End is the computed end date at 23:59:59,
                ' so the appointment covers whole days. For example, a Beginn of the 3rd at 10:00
                ' starts the appointment at 00:00 on the 3rd.
                app.Start = New Date(DatePart(DateInterval.Year, BauphasenDB.Beginn), DatePart(DateInterval.Month, BauphasenDB.Beginn), DatePart(DateInterval.Day, BauphasenDB.Beginn), 0, 0, 0)
                ' The end date comes from the shared helper, which uses Beginn, Dauer and the
                ' phase's own Saturday flag.
                Dim datBauphaseEnde As Date = DateTimeFunctions.DateBauphaseEndCheckWeekEnd(BauphasenDB.Beginn, BauphasenDB.Dauer, BauphasenDB.SamstagArbeit)
                app.End = New Date(DatePart(DateInterval.Year, datBauphaseEnde), DatePart(DateInterval.Month, datBauphaseEnde), DatePart(DateInterval.Day, datBauphaseEnde), 23, 59, 59)
                ' Transparent is the default. Only phases whose crew is found and whose end date
                ' is today or later get the crew's colour, so phases that ended before today and
                ' phases without a crew stay transparent.
                stdBrush = New SolidColorBrush(Colors.Transparent)
                app.URL = BauphasenDB.URL
                Dim Kolonnenbezeichnung As String = ""
                ' A KO_Index of 0 or below, or one not found in AppSettings.Kolonnen, leaves the
                ' crew name empty, which puts the appointment into the unassigned row.
                Dim intKolonneIndex As Integer = BauphasenDB.KO_Index
                If intKolonneIndex > 0 Then
                    Dim oKolonne As DataObjects.Kolonne = AppSettings.Kolonnen.Find(Function(fc As DataObjects.Kolonne) fc.KO_Index = intKolonneIndex)
                    If Not IsNothing(oKolonne) Then
                        Kolonnenbezeichnung = oKolonne.Bezeichnung
                        If datBauphaseEnde >= Date.Today Then
                            stdBrush = New SolidColorBrush(oKolonne.MediaColor)
                        End If
                    End If
                End If
                app.Category = New Category() With {.CategoryBrush = stdBrush}
                app.IsAllDayEvent = True
                ' Repair phases under WinGALLENEX are still added to Appointments, only without a
                ' crew resource.
                If AppSettings.WinGALLENEXLizenziert AndAlso BauphasenDB.Reparatur Then
                    'Reparatur-Bauphasen werden nicht angezeigt
                Else
                    app.Resources.Add(New Resource(Kolonnenbezeichnung, "Kolonne"))
                End If
                Me._Appointments.Add(app)
            Next BauphasenDB
            ' Work order dates become one-day, high-importance, violet appointments in the
            ' unassigned row. Subject and body stay empty when no matching work order or document
            ' is found.
            If AppSettings.WinGALLENEXLizenziert = True Then
                For Each aktTermin As ArbAufTermin In AppSettings.ArbeitsauftraegeTermine
                    Dim strSubject As String = String.Empty
                    Dim strBody As String = String.Empty
                    If Not IsNothing(AppSettings.Arbeitsauftraege) Then
                        Dim aktArbAuf As ViewModels.ArbeitsauftragViewModel = AppSettings.Arbeitsauftraege.Find(Function(f As ViewModels.ArbeitsauftragViewModel) f.ArbeitsauftragGUID = aktTermin.ArbeitsauftragGUID)
                        If Not IsNothing(aktArbAuf) Then
                            If Not IsNothing(aktArbAuf.Dokument) Then
                                strSubject = aktArbAuf.Dokument.Schlagworte
                                strBody = "erstellt durch: " & aktArbAuf.Dokument.ErstelltDurch & vbCrLf
                                If Not IsNothing(aktArbAuf.Dokument.ErstelltAm) Then
                                    strBody &= "erstellt am: " & aktArbAuf.Dokument.ErstelltAm.ToString & vbCrLf
                                End If
                                strBody &= "Auftrag-Key: " & aktArbAuf.Dokument.AuftragKey
                            End If
                        End If
                    End If

                    ' Url holds the work order date's GUID, not a web address.
                    Dim app As New KolonnenÜbersichtAppointment With {
                        .Subject = strSubject,
                        .Body = strBody,
                        .Importance = Importance.High,
                        .Category = New Category() With {.CategoryBrush = New SolidColorBrush(Colors.Violet)},
                        .IsAllDayEvent = True,
                        .Start = New Date(DatePart(DateInterval.Year, aktTermin.DatumZeit), DatePart(DateInterval.Month, aktTermin.DatumZeit), DatePart(DateInterval.Day, aktTermin.DatumZeit), 0, 0, 0),
                        .End = New Date(DatePart(DateInterval.Year, aktTermin.DatumZeit), DatePart(DateInterval.Month, aktTermin.DatumZeit), DatePart(DateInterval.Day, aktTermin.DatumZeit), 23, 59, 59),
                        .Url = aktTermin.ArbAufTerminGUID
                    }
                    app.Resources.Add(New Resource("", "Kolonne"))
                    Me._Appointments.Add(app)
                Next aktTermin
            End If

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub UpdateWorkingHours()
        Try
            ' Clearing first keeps repeated calls from stacking weekend slots.
            Me._WorkingHours.Clear()
            ' The base date only fixes the slot's time of day and length. The weekly recurrence
            ' pattern places it on the weekday.
            Dim startdate As DateTime = New Date(2011, 1, 1, 0, 0, 0)
            Dim enddate As DateTime = New Date(2011, 1, 1, 23, 59, 59)
            ' With Saturday work, the slot starts Saturday at 23:59:59 and ends two base days
            ' later at 00:00, one day and one second, covering Sunday. Otherwise it starts Friday
            ' at 23:59:59 and ends three base days later, two days and one second, covering
            ' Saturday and Sunday.
            If AppSettings.EinstellungenFirma.SamstagArbeit Then
                Me._WorkingHours.Add(New NoWorkSlotKolonnenÜbersicht(enddate, startdate.AddDays(2)) With {
                                    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
            Else
                Me._WorkingHours.Add(New NoWorkSlotKolonnenÜbersicht(enddate, startdate.AddDays(3)) With {
                                    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
            End If

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class

''' <summary>
''' Slot type used for the recurring weekend slot. Holiday slots use plain Slot.
''' </summary>
Public Class NoWorkSlotKolonnenÜbersicht
    Inherits Slot

    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    ''' <summary>
    ''' The copy is created as this subclass with the same start and end, and CopyFrom then copies
    ''' the remaining slot state. A copy therefore keeps the subclass type instead of becoming a
    ''' plain Slot.
    ''' </summary>
    Public Overrides Function Copy() As Slot
        Dim slotCopy As Slot = New NoWorkSlotKolonnenÜbersicht(Me.Start, Me.[End])
        slotCopy.CopyFrom(Me)
        Return slotCopy
    End Function
End Class
