' Date and time helpers: shifting a date by fractional hours, turning decimal hours into whole
' minutes and an "h:mm" text or date, building date literals from parsed strings, finding the
' Monday of a week and the last day of a month, computing calendar weeks and their year, naming
' German months and weekdays, and cutting seconds off a time. The string and Date overloads of the
' month and weekday name methods share one mapping, with the Date overload reducing its date to
' the number first. GetKWJahr builds on GetKalenderwoche, which consults the shared JahreMit53KW
' year list.
Namespace Common.VB.Classes
Public Class DateTimeFunctions

  '--- Konstanten ---
Public Shared JahreMit53KW() As Integer = {2015, 2020, 2026, 2032}

#Region "Public Methods"

  ''' <summary>
  ''' Addiert zum übergebenen Zeitpunkt eine Anzahl von Stunden
  ''' </summary>
  Public Shared Function AddHour(ByVal pdatZeit As Date, ByVal pdblStd As Double) As Date
    ' The hours are turned into minutes before adding, so 1.5 hours adds 90 minutes.
    Return DateAdd(DateInterval.Minute, pdblStd * 60, pdatZeit)
  End Function

  ''' <summary>
  ''' The sign is dropped before conversion, so -2.25 gives the minimum date plus 2:15; 25 hours
  ''' rolls over into the next day of that date.
  ''' </summary>
  Public Shared Function ConvertHoursToHHMMDate(ByVal pdblHours As Double) As Date
    Return Date.MinValue + ConvertHoursToHHMMTimeSpan(Math.Abs(pdblHours))
  End Function

  ''' <summary>
  ''' Tracing -1.5: the span is -90 minutes, TotalHours truncates to -1 and Minutes is -30, giving
  ''' "1:30" by default or "-1:30" with the sign flag. The sign is taken from the span, not from the
  ''' hour part, so -0.25 still gives "-0:15". Hours above 24 stay whole, so 25.5 gives "25:30".
  ''' </summary>
  Public Shared Function ConvertHoursToHHMMString(ByVal pdblHours As Double, Optional ByVal pbolMinusSign As Boolean = False) As String
    Dim tsp As TimeSpan = ConvertHoursToHHMMTimeSpan(pdblHours)
    Dim h As Integer = CInt(Fix(tsp.TotalHours))
    If Not pbolMinusSign Then
      h = Math.Abs(h)
    End If
    Return If(pbolMinusSign AndAlso tsp < TimeSpan.Zero, "-", "") & Math.Abs(h).ToString() & ":" & Math.Abs(tsp.Minutes).ToString("00")
  End Function

  ''' <summary>
  ''' Rounds to whole minutes with halves going away from zero, so 2.5 minutes becomes 3 and -2.5
  ''' becomes -3.
  ''' </summary>
  Public Shared Function ConvertHoursToHHMMTimeSpan(ByVal pdblHours As Double) As TimeSpan
    Return TimeSpan.FromMinutes(Math.Round(pdblHours * 60, MidpointRounding.AwayFromZero))
  End Function

  Public Shared Function GetDateForAccess(ByVal pstrDatIn As String) As String

    Dim datIn As Date
    Dim strOut As String = ""

    ' Parsing follows the current culture; text that does not parse yields an empty string.
    If Date.TryParse(pstrDatIn, datIn) Then
      ' Produces "#" + month/day/four-digit year + "#", with each part zero-padded and the month
      ' first.
      strOut = "#" & _
        DatePart(DateInterval.Month, datIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString("00") & "/" & _
        DatePart(DateInterval.Day, datIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString("00") & "/" & _
        DatePart(DateInterval.Year, datIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString("0000") & "#"
    End If

    Return strOut

  End Function

  Public Shared Function GetDateForSQL(ByVal pstrDatIn As String) As String

    Dim datIn As Date
    Dim strOut As String = ""

    If Date.TryParse(pstrDatIn, datIn) Then
      ' The dots are literal separators in this format, so day 5 of month 3 gives "03.05.yyyy"
      ' with the month first; unparseable input returns an empty string.
      strOut = datIn.ToString("MM.dd.yyyy")
    End If

    Return strOut

  End Function

  Public Shared Function GetDatumErsterTagWoche(ByVal pdatStart As Date) As Date

    Dim datOut As Date = pdatStart

    ' With Sunday as first day, Weekday gives Sunday 1 and Monday 2, which equals the value of
    ' FirstDayOfWeek.Monday, so the loop stops on a Monday after at most six steps back; a Monday
    ' is returned unchanged and the time of day is kept.
    Do Until Weekday(datOut, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Monday
      datOut = DateAdd(DateInterval.Day, -1, datOut)
    Loop

    Return datOut

  End Function

  Public Shared Function GetDatumLetzterTagMonat(ByVal pdatStart As Date) As Date

    Dim datOut As Date = pdatStart

    ' Steps forward a day at a time until the month differs from the start month, then one day
    ' back; for December the step into January lands back on December 31. The time of day is kept.
    Do Until DatePart(DateInterval.Month, datOut, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) <> DatePart(DateInterval.Month, pdatStart, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
      datOut = DateAdd(DateInterval.Day, 1, datOut)
    Loop
    datOut = DateAdd(DateInterval.Day, -1, datOut)

    Return datOut

  End Function

  Public Shared Function GetKalenderwoche(ByVal pdatDatum As Date) As Integer
    Dim lngKW As Integer

    ' ISO style counting: weeks start on Monday and week 1 is the first with at least four days in
    ' the new year.
    lngKW = DatePart(DateInterval.WeekOfYear, pdatDatum, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)

    If lngKW = 53 Then
      ' The year checked is the week's year, which in January is the previous calendar year.
      If Array.IndexOf(JahreMit53KW, DatePart(DateInterval.Year, pdatDatum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - If(pdatDatum.Month = 1, 1, 0)) < 0 Then
        ' A 53 is only kept when the week's year is in JahreMit53KW; otherwise, for example for a
        ' late December date in an unlisted year, week 1 is returned instead.
        lngKW = 1
      End If
    End If

    Return lngKW

  End Function

  Public Shared Function GetKWJahr(ByVal pdatIn As Date) As String
    Dim lngKW As Integer

    lngKW = GetKalenderwoche(pdatIn)

    Dim intJahr As Integer = DatePart(DateInterval.Year, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
    ' Corrects the calendar year to the week's year: week 1 found in December belongs to the next
    ' year, week 52 or 53 found in January to the previous one.
    If lngKW = 1 AndAlso pdatIn.Month = 12 Then intJahr += 1
    If lngKW >= 52 AndAlso pdatIn.Month = 1 Then intJahr -= 1

    ' Result has the form "n. KW (yyyy)", with the year the week belongs to.
    Return lngKW.ToString() & ". KW" & " (" & _
      intJahr.ToString() & ")"

  End Function

  Public Shared Function GetMonatName(ByVal pintMonat As Integer, Optional ByVal pbolShortFormat As Boolean = False) As String

    ' Numbers 1 to 12 give German month names, with the short form abbreviated by a dot except for
    ' "Mai"; any other number gives an empty string.
    Select Case pintMonat
      Case 1
        GetMonatName = If(pbolShortFormat, "Jan.", "Januar")
      Case 2
        GetMonatName = If(pbolShortFormat, "Feb.", "Februar")
      Case 3
        GetMonatName = If(pbolShortFormat, "Mär.", "März")
      Case 4
        GetMonatName = If(pbolShortFormat, "Apr.", "April")
      Case 5
        GetMonatName = If(pbolShortFormat, "Mai", "Mai")
      Case 6
        GetMonatName = If(pbolShortFormat, "Jun.", "Juni")
      Case 7
        GetMonatName = If(pbolShortFormat, "Jul.", "Juli")
      Case 8
        GetMonatName = If(pbolShortFormat, "Aug.", "August")
      Case 9
        GetMonatName = If(pbolShortFormat, "Sep.", "September")
      Case 10
        GetMonatName = If(pbolShortFormat, "Okt.", "Oktober")
      Case 11
        GetMonatName = If(pbolShortFormat, "Nov.", "November")
      Case 12
        GetMonatName = If(pbolShortFormat, "Dez.", "Dezember")
      Case Else
        GetMonatName = String.Empty
    End Select

  End Function

  Public Shared Function GetMonatName(ByVal pdatDatum As Date, Optional ByVal pbolShortFormat As Boolean = False) As String

    Dim lngMonat As Integer
    Dim strOut As String

    ' Reduces the date to its month number so the integer overload does the naming.
    lngMonat = DatePart(DateInterval.Month, pdatDatum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
    strOut = GetMonatName(lngMonat, pbolShortFormat)

    Return strOut

  End Function

  Public Shared Function GetWochentag(ByVal pinWochentag As Integer, Optional ByVal pbolShortFormat As Boolean = False) As String

    ' The numbers follow the FirstDayOfWeek values, Sunday 1 through Saturday 7; anything else,
    ' including 0, gives an empty string.
    Select Case pinWochentag
      Case FirstDayOfWeek.Monday
        GetWochentag = If(pbolShortFormat, "Mo", "Montag")
      Case FirstDayOfWeek.Tuesday
        GetWochentag = If(pbolShortFormat, "Di", "Dienstag")
      Case FirstDayOfWeek.Wednesday
        GetWochentag = If(pbolShortFormat, "Mi", "Mittwoch")
      Case FirstDayOfWeek.Thursday
        GetWochentag = If(pbolShortFormat, "Do", "Donnerstag")
      Case FirstDayOfWeek.Friday
        GetWochentag = If(pbolShortFormat, "Fr", "Freitag")
      Case FirstDayOfWeek.Saturday
        GetWochentag = If(pbolShortFormat, "Sa", "Samstag")
      Case FirstDayOfWeek.Sunday
        GetWochentag = If(pbolShortFormat, "So", "Sonntag")
      Case Else
        GetWochentag = String.Empty
    End Select

  End Function

  Public Shared Function GetWochentag(ByVal pdatDatum As Date, Optional ByVal pbolShortFormat As Boolean = False) As String

    Dim DayOfW As Integer
    Dim strOut As String

    ' Counting with Sunday as first day yields the same 1 to 7 numbering the integer overload
    ' expects.
    DayOfW = DatePart(DateInterval.Weekday, pdatDatum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

    strOut = GetWochentag(DayOfW, pbolShortFormat)

    Return strOut

  End Function

  ''' <summary>
  ''' Gibt ein Zeitobjekt mit um Sekunden reduziertem Zeitwert
  ''' </summary>
  Public Shared Function SetSekundenNull(ByVal pdatIn As Date) As Date

    ' Rebuilding from year to minute drops seconds and all smaller parts; the new value has an
    ' unspecified Kind.
    Return New DateTime( _
    DatePart(DateInterval.Year, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), _
    DatePart(DateInterval.Month, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), _
    DatePart(DateInterval.Day, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), _
    DatePart(DateInterval.Hour, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), _
    DatePart(DateInterval.Minute, pdatIn, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), _
    0)

  End Function

#End Region

End Class
End Namespace
