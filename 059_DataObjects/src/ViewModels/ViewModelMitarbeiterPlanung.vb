' Prepares data for the Telerik ScheduleView for staff planning. It defines one resource type
' listing the active employees, builds appointments for the selected date from project positions
' of type Mitarbeiter, and fills a list of non-working slots. The constructor runs these steps in
' a fixed order; the appointments list must exist before SetAppointmentsMitarbeiterPlanung adds to
' it. ResourcesTypes is Shared, so each new instance replaces the value seen by all instances.
' Exceptions are shown with CdMsgBox and swallowed, so a failure leaves whatever state was built
' up to that point.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Namespace ViewModels
    Public Class ViewModelMitarbeiterPlanung


        ''' <summary>
        ''' Holds the non-working slots; UpdateWorkingHours clears and refills it.
        ''' </summary>
        Private _WorkingHours As ObservableCollection(Of Slot)
        Private _Appointments As ObservableCollection(Of Appointment)
        ''' <summary>
        ''' Shared across all instances; each constructor overwrites it.
        ''' </summary>
        Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)


        Public Property Appointments As ObservableCollection(Of Appointment)
            Get
                Return _Appointments
            End Get
            Set(ByVal value As ObservableCollection(Of Appointment))
                _Appointments = value
            End Set
        End Property

        Public Shared Property ResourcesTypes As ObservableCollection(Of ResourceType)
            Get
                Return _ResourcesTypes
            End Get
            Set(ByVal value As ObservableCollection(Of ResourceType))
                _ResourcesTypes = value
            End Set
        End Property

        ' Ressourcen definieren: Mitarbeiter
        Private Function GenerateResourceTypesMitarbeiterPlanung() As ObservableCollection(Of ResourceType)
            ' If reading AppSettings.Mitarbeiter throws, the error is shown and Nothing is
            ' returned, so ResourcesTypes becomes Nothing.
            Dim types As New ObservableCollection(Of ResourceType)
            Dim mitarbeiter As New ResourceType("Mitarbeiter")
            Try

                For Each ma As DataObjectMitarbeiter In AppSettings.Mitarbeiter
                    If ma.Aktiv Then
                        ' Both ResourceName and DisplayName take Name1. Appointments are given
                        ' Resource(pos.Name, "Mitarbeiter"), using the same type name created
                        ' above, so their names have to match Name1 to line up with these
                        ' resources.
                        mitarbeiter.Resources.Add(New MitarbeiterÜbersichtResource() With {.ResourceName = ma.Name1, .DisplayName = ma.Name1, .Nummer = ma.Nummer})
                    End If
                Next

                types.Add(mitarbeiter)
                Return types
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            Return Nothing
        End Function

        Public Sub New()
            Try
                ' Die Arbeitszeiten festlegen
                _WorkingHours = New ObservableCollection(Of Slot)()
                ' Must follow the creation of _WorkingHours; otherwise its Clear call would hit
                ' Nothing.
                UpdateWorkingHours()

                ' Liste initialisieren, die die Termine enthalten wird
                _Appointments = New ObservableCollection(Of Appointment)()

                ' Resourcentypen definieren
                _ResourcesTypes = GenerateResourceTypesMitarbeiterPlanung()

                ' Termine laden
                SetAppointmentsMitarbeiterPlanung()


            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub SetAppointmentsMitarbeiterPlanung()
            ' Every appointment shares this single brush from the settings.
            Dim ProjektColor As Brush = My.Settings.MitarbeiterplanungProjektColor
            ' Declared once, outside the loops. The four Select cases cover every combination of
            ' VM and NM, so it is always reassigned before it is read for each position.
            Dim Hinzufügen As Boolean

            For Each prj As DataObjectProjekt In AppSettings.Projekte
                For Each pos As DataObjectProjektPosition In prj.ItemsSource
                    ' Einsätze suchen
                    If pos.Typ = ResourceTyp.Mitarbeiter Then

                        ' Einsatz gefunden, Termin anlegen
                        Dim App As New Appointment
                        With App
                            .Body = "Projektbezeichnung: " & prj.PrjBezeichnung & vbNewLine & "PrjNr.: " & prj.PrjNr
                            .Subject = prj.Suchbegriff & " (" & prj.PrjNr & ")"
                            .Importance = Importance.None
                            ' The position's Guid is stored in Url, which links the appointment
                            ' back to its position.
                            .Url = pos.Guid
                            .IsAllDayEvent = False

                            Select Case True
                                ' The cases are mutually exclusive, and the first true one wins.
                                ' VM only gives 8:00–13:00 on AppSettings.SelectedDate, NM only
                                ' gives 13:00–18:00, and both give 8:00–18:00. Neither leaves
                                ' Start and End unset and the appointment is skipped.
                                Case Not pos.VM And Not pos.NM
                                    Hinzufügen = False
                                Case pos.VM And Not pos.NM
                                    ' vormittags
                                    .Start = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 8, 0, 0)
                                    .End = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 13, 0, 0)
                                    Hinzufügen = True
                                Case Not pos.VM And pos.NM
                                    ' nachmittags
                                    .Start = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 13, 0, 0)
                                    .End = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 18, 0, 0)
                                    Hinzufügen = True
                                Case pos.VM And pos.NM
                                    ' ganzer Tag
                                    .Start = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 8, 0, 0)
                                    .End = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate), 18, 0, 0)
                                    Hinzufügen = True
                            End Select


                            ' Category and resource are set even for skipped positions; that
                            ' object is simply discarded.
                            .Category = New Category() With {.CategoryBrush = ProjektColor}
                            .Resources.Add(New Resource(pos.Name, "Mitarbeiter"))
                        End With
                        If Hinzufügen Then
                            _Appointments.Add(App)
                        End If
                    End If
                Next
            Next
        End Sub

        Private Sub UpdateWorkingHours()
            Try

                Me._WorkingHours.Clear()

                ' These times are built from a fixed day, not SelectedDate. The slot runs from
                ' 23:59:59 of that day to midnight three days after its start, which is two days
                ' and one second long.
                Dim selectedDateMidnight As New DateTime(2011, 1, 1, 0, 0, 0)
                Dim selectedDateLastMinue As New DateTime(2011, 1, 1, 23, 59, 59)

                ' The recurrence pattern builds its day and frequency values by casting integers
                ' to the Telerik enums, with an interval of 1, so this single slot repeats instead
                ' of covering only the anchor day.
                Me._WorkingHours.Add(New NoWorkSlotProjektPlanung(selectedDateLastMinue, selectedDateMidnight.AddDays(3)) With {.RecurrencePattern = New RecurrencePattern(Nothing, CType(32, RecurrenceDays), CType(5, RecurrenceFrequency), 1, Nothing, Nothing)})

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

    End Class
End Namespace
