' A wage-type record used for hour entry. Stunden and StundenHHMM mirror each other: setting the
' hours derives the sign marker and a clock-style value, while setting the clock value derives the
' hours and keeps the previous sign. Both setters raise PropertyChanged through
' sendPropertyChanged. The shared factory builds a fresh list from AppSettings.Lohnarten and may
' preset one entry with the day's default hours taken from My.Settings. The remaining properties
' are plain stored values that raise no notifications.
Imports Common.VB.Classes
Imports System.ComponentModel

Namespace DataObjects
    Public Class DataObjectLohnart
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised only through sendPropertyChanged, which only the Stunden and StundenHHMM setters
        ''' call; the other setters stay silent, so bound views do not refresh when they change.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Returns copies of AppSettings.Lohnarten with zero hours in the same order. Only when
        ''' pbolVorbelegung is set and VorbelegungAktuell is 0 does one wage type get the day's
        ''' default hours. With pbolStdProjekt those hours go to the wage type whose number
        ''' GetStdProjektBezeichnung returns, instead of the day's configured one. The day is pdatStichtag, else
        ''' AppSettings.SelectedDate.
        ''' </summary>
        Public Shared Function GetNewLohnartenInstance(Optional pbolVorbelegung As Boolean = True, Optional pbolStdProjekt As Boolean = False, Optional pdatStichtag As Date? = Nothing) As List(Of DataObjectLohnart)

            Dim datStichtag As Date = If(pdatStichtag, AppSettings.SelectedDate)
            ' Mode 0 presets hours from the seasonal weekday settings, mode 1 returns the
            ' zero-hour list, and any other value falls through to the same zero-hour list.
            Dim intVorbelegung As Integer = My.Settings.VorbelegungAktuell
            Dim strAZ As String = String.Empty
            Dim strLA As String = String.Empty
            Dim lisLohnarten As New List(Of DataObjectLohnart)

            For Each dtoLA As DataObjectLohnart In AppSettings.Lohnarten
                ' Only RecordNr, Nummer and Bezeichnung are carried over; flags such as IsDefault
                ' or LohnartTyp keep their defaults. Assigning Stunden = 0 through the property
                ' also clears MinusStd and fills StundenHHMM.
                lisLohnarten.Add(New DataObjectLohnart With {.Stunden = 0, .RecordNr = dtoLA.RecordNr, .Nummer = dtoLA.Nummer, .Bezeichnung = dtoLA.Bezeichnung})
            Next

            'Vorbelegung von Lohnarten:
            If pbolVorbelegung Then

                Select Case intVorbelegung
                    Case = 0 'Winteraufzeichnung
                        ' The summer window takes month and day from the settings and the year
                        ' from SelectedDate. If SommerZeitVon falls after SommerZeitBis, no date
                        ' can match and winter is always used. A stored 29 February counts as 28
                        ' February in a non-leap year.
                        Dim SommerZeitVon As DateTime = New DateTime(DatePart(DateInterval.Year, datStichtag), DatePart(DateInterval.Month, My.Settings.SommerZeitVon), Math.Min(DatePart(DateInterval.Day, My.Settings.SommerZeitVon), Date.DaysInMonth(DatePart(DateInterval.Year, datStichtag), DatePart(DateInterval.Month, My.Settings.SommerZeitVon))))
                        Dim SommerZeitBis As DateTime = New DateTime(DatePart(DateInterval.Year, datStichtag), DatePart(DateInterval.Month, My.Settings.SommerZeitBis), Math.Min(DatePart(DateInterval.Day, My.Settings.SommerZeitBis), Date.DaysInMonth(DatePart(DateInterval.Year, datStichtag), DatePart(DateInterval.Month, My.Settings.SommerZeitBis))))
                        'Standardmäßig ist die Winterzeitaufzeichnung hinterlegt
                        If datStichtag >= SommerZeitVon And datStichtag <= SommerZeitBis Then
                            strAZ = My.Settings.Sommer_AZ
                            strLA = My.Settings.Sommer_LA
                        Else
                            strAZ = My.Settings.Winter_AZ
                            strLA = My.Settings.Winter_LA
                        End If

                        'Ermitteln der Arbeitszeit für den gewählten Tag
                        Dim arbZeit As String = String.Empty
                        Dim lohnart As String = String.Empty
                        ' Each setting must hold exactly seven pipe-separated parts (upper bound
                        ' 6), such as Winter_AZ = 8|8|8|8|6|0|0; any other count presets no hours.
                        If strAZ.Split("|").GetUpperBound(0) = 6 Then
                            ' With Sunday as the first day, Weekday returns 1 for Sunday through 7
                            ' for Saturday, so part 0 is Monday and part 6 is Sunday. Hours and
                            ' wage-type number come from the same position: a Friday (6) reads
                            ' part 4, which gives 6 hours with the example above.
                            Select Case Weekday(datStichtag, FirstDayOfWeek.Sunday)
                                Case = 2
                                    arbZeit = strAZ.Split("|")(0)
                                    lohnart = strLA.Split("|")(0)
                                Case = 3
                                    arbZeit = strAZ.Split("|")(1)
                                    lohnart = strLA.Split("|")(1)
                                Case = 4
                                    arbZeit = strAZ.Split("|")(2)
                                    lohnart = strLA.Split("|")(2)
                                Case = 5
                                    arbZeit = strAZ.Split("|")(3)
                                    lohnart = strLA.Split("|")(3)
                                Case = 6
                                    arbZeit = strAZ.Split("|")(4)
                                    lohnart = strLA.Split("|")(4)
                                Case = 7
                                    arbZeit = strAZ.Split("|")(5)
                                    lohnart = strLA.Split("|")(5)
                                Case = 1
                                    arbZeit = strAZ.Split("|")(6)
                                    lohnart = strLA.Split("|")(6)
                            End Select


                            'Gefundene ArbeitsZeit (=Lohnart-Standard-Winter für einen Tag) wird in Stunden umgerechnet und als Stunden hinterlegt...
                            Dim dblArbeitsZeit As Double = 0
                            ' TryParse uses the current culture, so the decimal separator in the
                            ' setting must match it; values that don't parse or aren't positive
                            ' leave every entry at zero.
                            If Double.TryParse(arbZeit, dblArbeitsZeit) Then
                                If dblArbeitsZeit > 0 Then
                                    Dim LAObj As DataObjectLohnart
                                    ' With pbolStdProjekt, the target is the number
                                    ' GetStdProjektBezeichnung returns through its ByRef argument,
                                    ' not the day's configured wage type; the description it
                                    ' returns is not used.
                                    If pbolStdProjekt Then
                                        Dim strBez As String = ""
                                        Dim strNummer As String = String.Empty
                                        AppSettings.GetStdProjektBezeichnung(1000, strBez, strNummer)
                                        ' Find returns the first entry with a matching number; if
                                        ' none matches, no entry gets hours.
                                        LAObj = lisLohnarten.Find(Function(fc) fc.Nummer = strNummer)
                                    Else
                                        LAObj = lisLohnarten.Find(Function(fc) fc.Nummer = lohnart)
                                    End If
                                    If Not IsNothing(LAObj) Then
                                        LAObj.Stunden = dblArbeitsZeit
                                    End If
                                End If
                            End If

                        End If
                    Case = 1 'Wochen-Standard
                        Return lisLohnarten
                End Select

            End If

            Return lisLohnarten
        End Function

        Private _RecordNr As Integer
        Private _Nummer As String
        Private _Bezeichnung As String

        Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                _Bezeichnung = value
            End Set
        End Property

        Private _ImpoZeitApp As Boolean
        Property ImpoZeitApp As Boolean
            Get
                Return _ImpoZeitApp
            End Get
            Set(value As Boolean)
                _ImpoZeitApp = value
            End Set
        End Property
        Private _IsDefault As Boolean
        Property IsDefault As Boolean
            Get
                Return _IsDefault
            End Get
            Set(value As Boolean)
                _IsDefault = value
            End Set
        End Property
        Private _IsReadOnly As Boolean
        Property IsReadOnly As Boolean
            Get
                Return _IsReadOnly
            End Get
            Set(value As Boolean)
                _IsReadOnly = value
            End Set
        End Property
        Private _LohnartTyp As Integer
        Property LohnartTyp As Integer
            Get
                Return _LohnartTyp
            End Get
            Set(value As Integer)
                _LohnartTyp = value
            End Set
        End Property
        Private _MinusStd As String
        Property MinusStd As String
            Get
                Return _MinusStd
            End Get
            Set(value As String)
                _MinusStd = value
            End Set
        End Property

        Property Nummer As String
            Get
                Return _Nummer
            End Get
            Set(value As String)
                _Nummer = value
            End Set
        End Property
        Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                _RecordNr = value
            End Set
        End Property
        Private _Reihenfolge As Integer
        Property Reihenfolge As Integer
            Get
                Return _Reihenfolge
            End Get
            Set(value As Integer)
                _Reihenfolge = value
            End Set
        End Property
        Private _Stunden As Double
        Property Stunden As Double
            Get
                Return _Stunden
            End Get
            Set(value As Double)
                ' Keeps the derived values in step: -1.5 sets MinusStd to "-", and StundenHHMM is
                ' recomputed from the signed hours. All three change events are raised after the
                ' fields are updated.
                _MinusStd = If(value < 0, "-", String.Empty)
                _Stunden = value
                _StundenHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(_Stunden)
                sendPropertyChanged("Stunden")
                sendPropertyChanged("MinusStd")
                sendPropertyChanged("StundenHHMM")
            End Set
        End Property
        Private _StundenHHMM As Date?
        Property StundenHHMM As Date?
            Get
                Return _StundenHHMM
            End Get
            Set(value As Date?)
                _StundenHHMM = value
                sendPropertyChanged("StundenHHMM")

                ' Only the time of day counts. The date part is subtracted, the hours are rounded
                ' to two places, and the sign held before the call is reapplied, so 01:45 gives
                ' 1.75, or -1.75 if Stunden was negative. A Nothing value leaves Stunden and
                ' MinusStd unchanged.
                If _StundenHHMM.HasValue Then
                    ' Captured before _Stunden is overwritten, since the new clock value carries
                    ' no sign.
                    Dim MiStSet As Boolean = _Stunden < 0
                    _Stunden = Math.Round((_StundenHHMM.Value - _StundenHHMM.Value.Date).TotalHours, 2)
                    If MiStSet Then _Stunden = -_Stunden
                    _MinusStd = If(MiStSet, "-", String.Empty)
                    sendPropertyChanged("Stunden")
                    sendPropertyChanged("MinusStd")
                End If

            End Set
        End Property

        Private _StundenNichtRechnen As Boolean
        Property StundenNichtRechnen As Boolean
            Get
                Return _StundenNichtRechnen
            End Get
            Set(value As Boolean)
                _StundenNichtRechnen = value
            End Set
        End Property

        ''' <summary>
        ''' Property names are passed as string literals, so each must match its property name
        ''' exactly for bindings to react.
        ''' </summary>
        Friend Overridable Sub sendPropertyChanged(ByVal sProp As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))

        End Sub

    End Class

End Namespace
