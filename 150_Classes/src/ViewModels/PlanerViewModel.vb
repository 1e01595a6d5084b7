' Builds the data behind a Telerik ScheduleView calendar and a weather forecast panel.
' TerminPlanerViewModel reads Classes.AppData once, in its constructor, and fills three
' collections. The special slots hold a recurring no-work slot plus one slot per holiday of the
' chosen year. A shared resource type decides which rows are shown. The appointments are all-day
' entries for work-order dates and employee absences. The constructor's order matters: the working
' hours must exist before the special slots copy them. WeatherInfoViewModel writes straight
' through to one WeatherInfo object and raises change events for the properties derived from it,
' and WetterVorhersageViewModel keeps a list of those plus a loading flag.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports CommonPlanBZP.DataObjects
Imports SQL_DB_Interface.Entities
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Namespace ViewModels
    Public Class TerminPlanerViewModel
#Region "Constants"
        Public Const ResourceNameArbAuf As String = "Arbeitsauftrag"
        Public Const ResourceNameBesBericht As String = "Besuchsbericht"
        Public Const ResourceNameMA As String = "Mitarbeiter"
        Public Const ResourceTypeTerminPlaner As String = "TerminPlaner"
#End Region ' Constants

#Region "Constructor"
        ''' <summary>
        ''' Every step runs inside one Try, so an exception shows its message and leaves the fields
        ''' after the failing step unset. For example, if reading AppData throws in
        ''' GenerateResourceTypes, _Appointments stays empty and ResourcesTypes keeps whatever an
        ''' earlier instance stored there.
        ''' </summary>
        Public Sub New(ByVal pintKalenderjahr As Integer, _
                       pdatVisiblePeriodStart As DateTime, _
                       pdatVisiblePeriodEnd As DateTime, _
                       ByVal pbolDisplayArbAuf As Boolean, _
                       ByVal pbolDisplayMitarbeiter As Boolean, _
                       ByVal pbolDisplayBesuchsberichte As Boolean)
            Try
                _Kalenderjahr = pintKalenderjahr
                _datVisiblePeriodStart = pdatVisiblePeriodStart
                _datVisiblePeriodEnd = pdatVisiblePeriodEnd

                _WorkingHours = New ObservableCollection(Of Slot)
                ' Must run before the copy below, otherwise the special slots would start without
                ' the no-work slot.
                UpdateWorkingHours()

                ' The constructor copies the current items into a new collection, so later changes
                ' to _WorkingHours do not reach _SpecialSlots, although the slot objects
                ' themselves are shared.
                _SpecialSlots = New ObservableCollection(Of Slot)(_WorkingHours)
                SetSpecialSlotsFeiertage()

                _Appointments = New ObservableCollection(Of Appointment)

                ' The Besuchsberichte flag only adds the row; SetAppointments has no such flag and
                ' creates Besuchsbericht appointments whenever work orders are displayed.
                _ResourcesTypes = GenerateResourceTypes(pbolDisplayArbAuf, pbolDisplayMitarbeiter, pbolDisplayBesuchsberichte)
                SetAppointments(pbolDisplayArbAuf, pbolDisplayMitarbeiter)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
#End Region ' Constructor

#Region "Public Properties"
        Public Property Appointments As ObservableCollection(Of Appointment)
            Get
                Return _Appointments
            End Get
            Set(value As ObservableCollection(Of Appointment))
                _Appointments = value
            End Set
        End Property

        ''' <summary>
        ''' Shared, so every new TerminPlanerViewModel overwrites the value seen by all instances.
        ''' </summary>
        Public Shared Property ResourcesTypes As ObservableCollection(Of ResourceType)
            Get
                Return _ResourcesTypes
            End Get
            Set(value As ObservableCollection(Of ResourceType))
                _ResourcesTypes = value
            End Set
        End Property

        Public Property SpecialSlots As ObservableCollection(Of Slot)
            Get
                ' The getter changes the slots. It adds each of the three TerminPlaner resources
                ' that a slot lacks, so every special slot applies to all three rows. Matching on
                ' name and type keeps repeated reads from adding duplicates.
                For Each lspeSlot As Slot In _SpecialSlots
                    If Not lspeSlot.Resources.Any(Function(r) r.ResourceName = ResourceNameArbAuf AndAlso r.ResourceType = ResourceTypeTerminPlaner) Then lspeSlot.Resources.Add(New Resource(ResourceNameArbAuf, ResourceTypeTerminPlaner))
                    If Not lspeSlot.Resources.Any(Function(r) r.ResourceName = ResourceNameBesBericht AndAlso r.ResourceType = ResourceTypeTerminPlaner) Then lspeSlot.Resources.Add(New Resource(ResourceNameBesBericht, ResourceTypeTerminPlaner))
                    If Not lspeSlot.Resources.Any(Function(r) r.ResourceName = ResourceNameMA AndAlso r.ResourceType = ResourceTypeTerminPlaner) Then lspeSlot.Resources.Add(New Resource(ResourceNameMA, ResourceTypeTerminPlaner))
                Next

                Return _SpecialSlots
            End Get
            Set(value As ObservableCollection(Of Slot))
                _SpecialSlots = value
            End Set
        End Property
#End Region 'Public Properties

#Region "Private Methods"
        Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime) As Slot
            ' IsReadOnly is False, so a holiday slot is marked but does not block editing in that
            ' range.
            Dim lspeSlot As New Slot() With {.Start = pdatStart, .[End] = pdatEnde, .IsReadOnly = False}
            lspeSlot.Resources.Add(New Resource(ResourceTypeTerminPlaner))
            Return lspeSlot
        End Function

        ''' <summary>
        ''' Returns one resource type, named TerminPlaner, holding only the rows whose flags are
        ''' set. With all three flags False, the type has no resources.
        ''' </summary>
        Private Function GenerateResourceTypes(ByVal pbolDisplayArbAuf As Boolean, ByVal pbolDisplayMitarbeiter As Boolean, ByVal pbolDisplayBesuchsberichte As Boolean) As ObservableCollection(Of ResourceType)
            Dim resourceTypes As New ObservableCollection(Of ResourceType)

            Dim resourceType As New ResourceType(ResourceTypeTerminPlaner)

            If pbolDisplayArbAuf Then
                resourceType.Resources.Add(New Resource() With {.ResourceName = ResourceNameArbAuf, .DisplayName = "  Arbeitsaufträge  "})
            End If
            If pbolDisplayBesuchsberichte Then
                resourceType.Resources.Add(New Resource() With {.ResourceName = ResourceNameBesBericht, .DisplayName = "  Besuchsberichte  "})
            End If

            If pbolDisplayMitarbeiter Then
                ' The line break splits this row header over two lines.
                resourceType.Resources.Add(New Resource() With {.ResourceName = ResourceNameMA, .DisplayName = "abwesende" & vbNewLine & "Mitarbeiter"})
            End If

            resourceTypes.Add(resourceType)

            Return resourceTypes
        End Function

        Private Sub SetAppointments(ByVal pbolDisplayArbAuf As Boolean, ByVal pbolDisplayMitarbeiter As Boolean)
            Try
                If pbolDisplayArbAuf Then
                    Dim lobjAppointmentArbAuf As Appointment
                    For Each lobjArbAufTermin As ArbAufTermin In Classes.AppData.Termine
                        ' The span is always midnight to 23:59 of the termin's date, so the time
                        ' of day is dropped here and only shown in the text below. Url and
                        ' UniqueId both carry the termin GUID.
                        lobjAppointmentArbAuf = New Appointment() With {.Url = lobjArbAufTermin.ArbAufTerminGUID, .Start = New Date(DatePart(DateInterval.Year, lobjArbAufTermin.DatumZeit), DatePart(DateInterval.Month, lobjArbAufTermin.DatumZeit), DatePart(DateInterval.Day, lobjArbAufTermin.DatumZeit), 0, 0, 0), .[End] = New Date(DatePart(DateInterval.Year, lobjArbAufTermin.DatumZeit), DatePart(DateInterval.Month, lobjArbAufTermin.DatumZeit), DatePart(DateInterval.Day, lobjArbAufTermin.DatumZeit), 23, 59, 0), .IsAllDayEvent = True}
                        ' Find returns Nothing when no work order has this GUID; the termin is
                        ' then skipped and never becomes an appointment.
                        Dim lspeArbAuf = Classes.AppData.Arbeitsauftraege.Find(Function(fc) fc.ArbeitsauftragGUID = lobjArbAufTermin.ArbeitsauftragGUID)
                        If Not IsNothing(lspeArbAuf) Then
                            ' With no Dokument, the null-conditional yields Nothing and the
                            ' subject ends with the key and an empty second line.
                            lobjAppointmentArbAuf.Subject = lspeArbAuf.AuftragKey & vbNewLine & lspeArbAuf.Dokument?.Schlagworte
                            ' An empty or missing processing status is shown as "-".
                            lobjAppointmentArbAuf.Body = lspeArbAuf.Dokument?.Schlagworte & vbNewLine & "Status: " & If(String.IsNullOrEmpty(lspeArbAuf.Dokument?.BearbStatus), "-", lspeArbAuf.Dokument?.BearbStatus)

                            ' Only a nonzero hour counts as a set time. For example, 08:15 gives
                            ' the subject "08:15 Uhr", then the key, then the keywords. A termin
                            ' at 00:30 has hour 0 and shows no time.
                            If DatePart(DateInterval.Hour, lobjArbAufTermin.DatumZeit) > 0 Then
                                lobjAppointmentArbAuf.Subject = lobjArbAufTermin.DatumZeit.ToString("HH:mm") & " Uhr" & vbNewLine & lobjAppointmentArbAuf.Subject
                                lobjAppointmentArbAuf.Body &= vbNewLine & "Start: " & lobjArbAufTermin.DatumZeit.ToString("HH:mm") & " Uhr"
                            End If

                            ' Defaults used when the work order has no Rubrik: the label "ohne
                            ' Zuordnung" and a white category brush.
                            Dim lstrRubrik As String = "ohne Zuordnung"
                            Dim lobjFarbeRubrik As Brush = New SolidColorBrush(Colors.White)

                            If Not IsNothing(lspeArbAuf.Rubrik) Then
                                lstrRubrik = lspeArbAuf.Rubrik.Bezeichnung
                                lobjFarbeRubrik = lspeArbAuf.Rubrik.FarbeBrush
                            End If

                            lobjAppointmentArbAuf.Body &= vbNewLine & "Rubrik: " & lstrRubrik

                            lobjAppointmentArbAuf.UniqueId = lobjArbAufTermin.ArbAufTerminGUID
                            lobjAppointmentArbAuf.Category = New Category With {.CategoryBrush = lobjFarbeRubrik}
                            ' IstArbeitsauftrag wins when both flags are set. When neither is set,
                            ' the appointment is still added but belongs to no row.
                            If lspeArbAuf.IstArbeitsauftrag Then
                                lobjAppointmentArbAuf.Resources.Add(New Resource(ResourceNameArbAuf, ResourceTypeTerminPlaner))
                            ElseIf lspeArbAuf.IstBesuchsbericht Then
                                lobjAppointmentArbAuf.Resources.Add(New Resource(ResourceNameBesBericht, ResourceTypeTerminPlaner))
                            End If

                            _Appointments.Add(lobjAppointmentArbAuf)
                        End If
                        lobjAppointmentArbAuf = Nothing
                    Next
                End If

                If pbolDisplayMitarbeiter Then
                    Dim lobjAppointmentMitarbeiter As Appointment
                    For Each Abwesenheit As PlanProjektdaten In Classes.AppData.MitarbeiterAbwesenheiten

                        ' A missing standard project only shortens the text. A missing employee
                        ' drops the absence entirely.
                        Dim lspeStandardProjekt = Classes.AppData.StandardProjekte.Find(Function(fc) fc.StdPrjIndex = Abwesenheit.StdPrjIndex)
                        Dim lspeMA = Classes.AppData.Mitarbeiter.Find(Function(fc) fc.Nummer = Abwesenheit.Nummer)

                        If Not IsNothing(lspeMA) Then
                            ' Like the work-order entries, an absence covers its date from
                            ' midnight to 23:59, with the employee's Name1 as subject.
                            lobjAppointmentMitarbeiter = New Appointment() With {.Url = Nothing, .Start = New Date(DatePart(DateInterval.Year, Abwesenheit.Datum), DatePart(DateInterval.Month, Abwesenheit.Datum), DatePart(DateInterval.Day, Abwesenheit.Datum), 0, 0, 0), .[End] = New Date(DatePart(DateInterval.Year, Abwesenheit.Datum), DatePart(DateInterval.Month, Abwesenheit.Datum), DatePart(DateInterval.Day, Abwesenheit.Datum), 23, 59, 0), .IsAllDayEvent = True, .Subject = lspeMA.Name1, .Body = Nothing}
                            If Not IsNothing(lspeStandardProjekt) Then
                                lobjAppointmentMitarbeiter.Subject &= vbNewLine & lspeStandardProjekt.KurzBezeichnung
                                lobjAppointmentMitarbeiter.Body = lspeStandardProjekt.KurzBezeichnung & ": " & lspeStandardProjekt.Bezeichnung
                            End If
                            Dim lobjFarbe As Brush = New SolidColorBrush(Colors.LightSkyBlue)
                            ' A fresh GUID per build, so the same absence gets a different
                            ' UniqueId each time the view model is constructed.
                            lobjAppointmentMitarbeiter.UniqueId = Guid.NewGuid.ToString()
                            lobjAppointmentMitarbeiter.Category = New Category With {.CategoryBrush = lobjFarbe}
                            lobjAppointmentMitarbeiter.Resources.Add(New Resource(ResourceNameMA, ResourceTypeTerminPlaner))

                            _Appointments.Add(lobjAppointmentMitarbeiter)
                        End If
                        lobjAppointmentMitarbeiter = Nothing
                    Next
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub SetSpecialSlotsFeiertage()
            Try
                ' Both bounds are inclusive but compared against midnight. A holiday dated on 31
                ' December with a later time of day would fall outside the year. And evaluates
                ' both comparisons without short-circuiting.
                Dim lstrSpecialSlotsFeiert = Classes.AppData.Feiertage.FindAll(Function(f As DataObjectFeiertag) f.Datum >= New Date(_Kalenderjahr, 1, 1) And f.Datum <= New Date(_Kalenderjahr, 12, 31))
                For Each lspeSpecialSlotFeiert In lstrSpecialSlotsFeiert
                    ' Each holiday slot lasts exactly one day, from the stored date to the same
                    ' time on the next day.
                    _SpecialSlots.Add(CreateSpecialSlotFeiertag(lspeSpecialSlotFeiert.Datum, DateAdd(DateInterval.Day, 1, lspeSpecialSlotFeiert.Datum)))
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End Sub

        Private Sub UpdateWorkingHours()
            Try
                ' Clearing first means a repeated call still leaves exactly one no-work slot.
                _WorkingHours.Clear()
                Dim myStart As DateTime = New DateTime(2011, 1, 1, 0, 0, 0)
                Dim myEnd As DateTime = New DateTime(2011, 1, 1, 23, 59, 59)

                ' A single weekly recurrence on Friday with interval 1. Its bounds are the base
                ' day's 23:59:59 and midnight three days after the base day, so the occurrence
                ' spans just over two days. The empty Integer? arguments leave the count, day of
                ' month and month unset.
                _WorkingHours.Add(New Classes.NoWorkSlot(myEnd, myStart.AddDays(3)) With {.RecurrencePattern = New RecurrencePattern(New Integer?(), RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, New Integer?(), New Integer?())})

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
#End Region ' Private Methods

#Region "Private Fields"
        Private _Appointments As ObservableCollection(Of Appointment)
        Private _datVisiblePeriodEnd As DateTime
        Private _datVisiblePeriodStart As DateTime
        Private _Kalenderjahr As Integer
        Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)
        Private _SpecialSlots As ObservableCollection(Of Slot)
        Private _WorkingHours As ObservableCollection(Of Slot)
#End Region ' Private Fields
    End Class

#Region "View/Controller Klasse"
    ''' <summary>
    ''' Wraps one WeatherInfo for display. Each setter writes to that object and then raises change
    ''' events for itself and for every formatted property that reads it, so bindings to the derived
    ''' strings refresh too.
    ''' </summary>
    Public Class WeatherInfoViewModel
        Inherits PropertyChangedBase

#Region "Konstruktor"
        Public Sub New(ByVal pWeatherInfo As WeatherForecast.WeatherInfo)
            _WeatherInfo = pWeatherInfo
        End Sub

#End Region ' Konstruktor

#Region "Öffentliche Eigenschaften"
        Public ReadOnly Property Datum As String
            Get
                ' Nothing for a DateTime is its default value, so an unset date shows an empty
                ' string. Otherwise the weekday comes from GetWochentag, followed by a date such
                ' as " (05.03.)".
                If WetterDate <> Nothing Then
                    Return DateTimeFunctions.GetWochentag(WetterDate, True) & " (" & WetterDate.ToString("dd.MM.") & ")"
                Else
                    Return ""
                End If
            End Get
        End Property

        Public ReadOnly Property Temperatur As String
            Get
                ' For example, low 3 and high 11 give "3˚C - 11˚C".
                Return String.Format("{0}˚C - {1}˚C", WetterLow, WetterHigh)
            End Get
        End Property

        Public ReadOnly Property Niederschlag As String
            Get
                Return String.Format("{0} % Nieders.", WetterNiederschlag)
            End Get
        End Property

        Public Property WetterDate As DateTime
            Get
                Return _WeatherInfo.DateOfDay
            End Get
            Set(value As DateTime)
                _WeatherInfo.DateOfDay = value
                ' Datum and WetterTag are computed from the date, so they are announced along with
                ' it.
                OnPropertyChanged(WetterDatePropertyName)
                OnPropertyChanged(DatumPropertyName)
                OnPropertyChanged(WetterTagPropertyName)
            End Set
        End Property

        Public Property WetterIconData As Byte()
            Get
                Return _WeatherInfo.IconData
            End Get
            Set(value As Byte())
                _WeatherInfo.IconData = value
                OnPropertyChanged(WetterIconDataPropertyName)
            End Set
        End Property

        Public Property WetterIconId As String
            Get
                Return _WeatherInfo.IconId
            End Get
            Set(value As String)
                _WeatherInfo.IconId = value
                OnPropertyChanged(WetterIconIdPropertyName)
                ' WetterIconNo is parsed from the id, so it must be refreshed whenever the id
                ' changes.
                OnPropertyChanged(WetterIconNoPropertyName)
            End Set
        End Property

        Public ReadOnly Property WetterIconNo As Integer
            Get
                Dim lintWettericonNo = 0
                ' TryParse sets the result to 0 when parsing fails, so "09" gives 9, while "abc"
                ' or Nothing give 0.
                Integer.TryParse(WetterIconId, lintWettericonNo)
                Return lintWettericonNo
            End Get
        End Property

        Public Property WetterHigh As Integer
            Get
                Return _WeatherInfo.HighTemp
            End Get
            Set(value As Integer)
                _WeatherInfo.HighTemp = value
                OnPropertyChanged(WetterHighPropertyName)
                OnPropertyChanged(TemperaturPropertyName)
            End Set
        End Property

        Public Property WetterLow As Integer
            Get
                Return _WeatherInfo.LowTemp
            End Get
            Set(value As Integer)
                _WeatherInfo.LowTemp = value
                OnPropertyChanged(WetterLowPropertyName)
                OnPropertyChanged(TemperaturPropertyName)
            End Set
        End Property

        Public ReadOnly Property WetterTag As String
            Get
                ' Unlike Datum, this does not check for an unset date and formats the default date
                ' as it is.
                Return DateTimeFunctions.GetWochentag(WetterDate, True)
            End Get
        End Property

        Public Property WetterText As String
            Get
                Return _WeatherInfo.WeatherText
            End Get
            Set(value As String)
                _WeatherInfo.WeatherText = value
                OnPropertyChanged(WetterTextPropertyName)
            End Set
        End Property

        Public Property WetterNiederschlag As Integer
            Get
                Return _WeatherInfo.Precipitation
            End Get
            Set(value As Integer)
                _WeatherInfo.Precipitation = value
                OnPropertyChanged(WetterNiederschlagPropertyName)
                OnPropertyChanged(NiederschlagPropertyName)
            End Set
        End Property

#End Region ' Öffentliche Eigenschaften

#Region "Öffentliche Propertynamen"
        ''' <summary>
        ''' These are public, writable fields passed to OnPropertyChanged. Each must equal its
        ''' property's name, or bindings on that property stop refreshing.
        ''' </summary>
        Public DatumPropertyName As String = "Datum"
        Public TemperaturPropertyName As String = "Temperatur"
        Public NiederschlagPropertyName As String = "Niederschlag"

        Public WetterDatePropertyName As String = "WetterDate"
        Public WetterIconDataPropertyName As String = "WetterIconData"
        Public WetterIconIdPropertyName As String = "WetterIconId"
        Public WetterIconNoPropertyName As String = "WetterIconNo"
        Public WetterHighPropertyName As String = "WetterHigh"
        Public WetterLowPropertyName As String = "WetterLow"
        Public WetterTagPropertyName As String = "WetterTag"
        Public WetterTextPropertyName As String = "WetterText"
        Public WetterNiederschlagPropertyName As String = "WetterNiederschlag"

#End Region ' Öffentliche Propertynamen

#Region "Private Felder"
        Private _WeatherInfo As WeatherForecast.WeatherInfo
#End Region ' Private Felder
    End Class

    ''' <summary>
    ''' Holds the forecast days shown in the panel and a loading flag. WeatherInfosEmpty is kept
    ''' current by listening to the collection itself.
    ''' </summary>
    Public Class WetterVorhersageViewModel
        Inherits PropertyChangedBase

#Region "Konstruktor"
        Public Sub New()

            ' This works because _WeatherInfos is created by its field initializer, which runs
            ' before the constructor body. The property always returns that same instance, so the
            ' handler never has to be moved to another collection.
            AddHandler WeatherInfos.CollectionChanged, AddressOf Evt_WeatherInfos_CollectionChanged

        End Sub
#End Region ' Konstruktor

#Region "Öffentliche Eigenschaften"
        Public Property IsLoading As Boolean
            Get
                Return _IsLoading
            End Get
            Set(value As Boolean)
                ' A change event is raised only when the value actually changes, so setting the
                ' same value twice notifies once.
                If (value <> _IsLoading) Then
                    _IsLoading = value
                    OnPropertyChanged("IsLoading")
                End If
            End Set
        End Property

        Public ReadOnly Property WeatherInfos As ObservableCollection(Of WeatherInfoViewModel)
            Get
                Return _WeatherInfos
            End Get
        End Property

        Public ReadOnly Property WeatherInfosEmpty As Boolean
            Get
                ' A derived value with no setter of its own. Bindings learn about changes only
                ' through the CollectionChanged handler below.
                Return WeatherInfos.Count = 0
            End Get
        End Property

#End Region ' Öffentliche Eigenschaften

#Region "Private Methoden"
        ''' <summary>
        ''' Any add, remove, replace or reset re-announces emptiness, even when the count stays
        ''' above zero.
        ''' </summary>
        Private Sub Evt_WeatherInfos_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            OnPropertyChanged("WeatherInfosEmpty")
        End Sub

#End Region ' Private Methoden

#Region "Private Felder"
        Private _IsLoading As Boolean


        Private _WeatherInfos As New ObservableCollection(Of WeatherInfoViewModel)


#End Region ' Private Felder
    End Class

#End Region ' View/Controller Klasse
End Namespace
