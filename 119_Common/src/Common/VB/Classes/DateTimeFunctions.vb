' Shared helpers that turn dates into text for Access and SQL literals, German month and weekday
' names, and calendar week labels (weeks start Monday, and the first week with four days in the
' new year is week 1). They also convert decimal hours into a TimeSpan, Date or "h:mm" text. All
' three hours converters go through ConvertHoursToHHMMTimeSpan, so they share its rounding to
' whole minutes. GetKWJahr builds on GetKalenderwoche, which corrects week 53 using the
' JahreMit53KW list. The only shared state is that public, writable array.
Namespace Common.VB.Classes

    Public Class DateTimeFunctions
        ''' <summary>
        ''' Years in which GetKalenderwoche keeps a computed week 53; for any other year it reports
        ''' week 1 instead. Because the array is public and writable, changing it changes every
        ''' later week result.
        ''' </summary>
        Public Shared JahreMit53KW() As Integer = {2015, 2020, 2026, 2032}

        Public Shared Function GetDateForAccess(pstrDatIn As String) As String
            Dim lDatum As Date
            Dim ldatVal As String = ""
            If Date.TryParse(pstrDatIn, lDatum) Then
                ' Builds "#MM/dd/yyyy#" from the parsed date, e.g. 5 March 2024 gives
                ' "#03/05/2024#". Input is parsed with the current culture; unparsable input gives
                ' "".
                ldatVal = "#" & DatePart(DateInterval.Month, lDatum).ToString("00") & "/" & DatePart(DateInterval.Day, lDatum).ToString("00") & "/" & DatePart(DateInterval.Year, lDatum).ToString("0000") & "#"
            End If
            Return ldatVal
        End Function

        Public Shared Function GetDateForSQL(pstrDatIn As String) As String
            Dim lDatum As Date
            Dim ldatVal As String = ""
            If Date.TryParse(pstrDatIn, lDatum) Then
                ' The "." in the pattern is a literal, so 5 March 2024 gives "03.05.2024" with
                ' month first; unparsable input gives "".
                ldatVal = lDatum.ToString("MM.dd.yyyy")
            End If
            Return ldatVal
        End Function

        Public Shared Function GetDatumErsterTagWoche(ByVal pdatStart As Date) As Date
            Dim ldatVal As Date = pdatStart
            ' Weekday uses Sunday as day 1, so 2 means Monday. The loop steps back until it
            ' reaches Monday, and a Monday is returned unchanged. For example, Thursday 7 March
            ' 2024 gives Monday 4 March 2024. The time of day is kept.
            Do Until Weekday(ldatVal) = 2 'vbMonday
                ldatVal = DateAdd(DateInterval.Day, -1, ldatVal)
            Loop
            Return ldatVal
        End Function

        Public Shared Function GetDatumLetzterTagMonat(ByVal pdatStart As Date) As Date
            Dim ldatVal As Date = pdatStart
            ' Steps forward one day at a time until the month changes, then goes back one day. For
            ' example, 15 February 2024 runs to 1 March, so the result is 29 February 2024. The
            ' time of day is kept.
            Do While DatePart(DateInterval.Month, ldatVal) = DatePart(DateInterval.Month, pdatStart)
                ldatVal = DateAdd(DateInterval.Day, 1, ldatVal)
            Loop
            Return DateAdd(DateInterval.Day, -1, ldatVal)
        End Function

        Public Shared Function GetKalenderwoche(pdatDatum As Date) As Integer
            Dim lintKW As Integer = DatePart(DateInterval.WeekOfYear, pdatDatum, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
            ' Only a computed week 53 is checked. If it falls in December 2024, 2024 is not
            ' listed, so the result becomes 1. A January 2021 date with week 53 is checked against
            ' 2020, which is listed, so 53 stays.
            If lintKW = 53 Then
                ' The year compared against JahreMit53KW is the calendar year of the date, or the
                ' previous year for January dates.
                Dim lintTMPYear As Integer = DatePart(DateInterval.Year, pdatDatum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                If DatePart(DateInterval.Month, pdatDatum) = 1 Then lintTMPYear -= 1
                'sofern das Jahr keine 53. KW hat, springt er auf die 1. KW.
                If Array.IndexOf(DateTimeFunctions.JahreMit53KW, lintTMPYear) < 0 Then lintKW = 1
            End If
            Return lintKW
        End Function

        ''' <summary>
        ''' Gives text such as "53. KW (2020)". The year shown is always the date's own calendar
        ''' year, without the January adjustment made inside GetKalenderwoche.
        ''' </summary>
        Public Shared Function GetKWJahr(pdatIn As Date) As String
            Dim lintKW As Integer = GetKalenderwoche(pdatIn)
            Return lintKW.ToString & ". KW (" & DatePart(DateInterval.Year, pdatIn).ToString & ")"
        End Function

        ''' <summary>
        ''' Accepts 1 to 12; any other number gives an empty string. May has no shorter form, so
        ''' both formats give "Mai".
        ''' </summary>
        Public Shared Function GetMonatName(ByVal pintMonat As Integer, Optional ByVal pbolShortFormat As Boolean = False) As String
            Select Case pintMonat
                Case 1
                    Return If(pbolShortFormat, "Jan.", "Januar")
                Case 2
                    Return If(pbolShortFormat, "Feb.", "Februar")
                Case 3
                    Return If(pbolShortFormat, "Mär.", "März")
                Case 4
                    Return If(pbolShortFormat, "Apr.", "April")
                Case 5
                    Return If(pbolShortFormat, "Mai", "Mai")
                Case 6
                    Return If(pbolShortFormat, "Jun.", "Juni")
                Case 7
                    Return If(pbolShortFormat, "Jul.", "Juli")
                Case 8
                    Return If(pbolShortFormat, "Aug.", "August")
                Case 9
                    Return If(pbolShortFormat, "Sep.", "September")
                Case 10
                    Return If(pbolShortFormat, "Okt.", "Oktober")
                Case 11
                    Return If(pbolShortFormat, "Nov.", "November")
                Case 12
                    Return If(pbolShortFormat, "Dez.", "Dezember")
                Case Else
                    Return String.Empty
            End Select
        End Function

        Public Shared Function GetMonatName(ByVal pdatDatum As Date, Optional ByVal pbolShortFormat As Boolean = False) As String
            Return GetMonatName(DatePart(DateInterval.Month, pdatDatum), pbolShortFormat)
        End Function

        ''' <summary>
        ''' The numbering follows the VB Weekday convention, with 1 for Sunday through 7 for
        ''' Saturday; values outside 1 to 7 give an empty string.
        ''' </summary>
        Public Shared Function GetWochentag(ByVal pinWochentag As Integer, Optional ByVal pbolShortFormat As Boolean = False) As String
            Select Case pinWochentag
                Case 2 'vbMonday
                    Return If(pbolShortFormat, "Mo", "Montag")
                Case 3 'vbTuesday
                    Return If(pbolShortFormat, "Di", "Dienstag")
                Case 4 'vbWednesday
                    Return If(pbolShortFormat, "Mi", "Mittwoch")
                Case 5 'vbThursday
                    Return If(pbolShortFormat, "Do", "Donnerstag")
                Case 6 'vbFriday
                    Return If(pbolShortFormat, "Fr", "Freitag")
                Case 7 'vbSaturday
                    Return If(pbolShortFormat, "Sa", "Samstag")
                Case 1 'vbSunday
                    Return If(pbolShortFormat, "So", "Sonntag")
                Case Else
                    Return String.Empty
            End Select
        End Function

        Public Shared Function GetWochentag(ByVal pdatDatum As Date, Optional ByVal pbolShortFormat As Boolean = False) As String
            ' Passing FirstDayOfWeek.Sunday explicitly keeps the number aligned with the cases
            ' above whatever the system's first day of the week is.
            Return GetWochentag(DatePart(DateInterval.Weekday, pdatDatum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), pbolShortFormat)
        End Function

        Public Shared Function SetSekundenNull(ByVal pdatIn As Date) As Date
            ' Rebuilding from parts drops both seconds and milliseconds, and the result has Kind
            ' Unspecified.
            Return New Date(DatePart(DateInterval.Year, pdatIn), DatePart(DateInterval.Month, pdatIn), DatePart(DateInterval.Day, pdatIn), DatePart(DateInterval.Hour, pdatIn), DatePart(DateInterval.Minute, pdatIn), 0)
        End Function

        Public Shared Function AddHour(ByVal pdatZeit As Date, ByVal pdblStd As Double) As Date
            ' The hours are converted to minutes first, so 1.5 hours adds 90 minutes.
            Return DateAdd(DateInterval.Minute, pdblStd * 60, pdatZeit)
        End Function

        ''' <summary>
        ''' The sign is dropped and hours beyond 24 roll into later days, so 1.75 gives 1 January
        ''' 0001 01:45 and 25.5 gives 2 January 0001 01:30.
        ''' </summary>
        Public Shared Function ConvertHoursToHHMMDate(ByVal pdblHours As Double) As Date
            'Solange nicht klar ist, welches Datum verwendet werden soll, wird immer das 'MinValue' verwendet.
            Return Date.MinValue + ConvertHoursToHHMMTimeSpan(Math.Abs(pdblHours))
        End Function

        Public Shared Function ConvertHoursToHHMMString(ByVal pdblHours As Double, Optional pbolMinusSign As Boolean = False) As String
            Dim ltspValue As TimeSpan = ConvertHoursToHHMMTimeSpan(pdblHours)
            ' Truncation toward zero keeps the sign inside the hour count for anything of at least
            ' one hour. For example, -1.5 gives -1 here, which yields "-1:30" with the sign flag
            ' and "1:30" without it.
            Dim lintHours As Integer = CInt(Math.Truncate(ltspValue.TotalHours))
            If pbolMinusSign = False Then
                lintHours = Math.Abs(lintHours)
            End If
            Dim lintMinutes As Integer = Math.Abs(ltspValue.Minutes)
            ' An explicit "-" is needed only when the hour part is 0, because 0 cannot carry the
            ' sign. For example, -0.5 gives "-0:30" with the flag and "0:30" without it.
            Return If(pbolMinusSign AndAlso lintHours = 0 AndAlso ltspValue.Ticks < 0, "-", "") & lintHours.ToString & ":" & lintMinutes.ToString("00")
        End Function

        Public Shared Function ConvertHoursToHHMMTimeSpan(ByVal pdblHours As Double) As TimeSpan
            ' Rounds to whole minutes away from zero, so 1.0125 hours, which is 60.75 minutes,
            ' becomes 61 minutes.
            Return TimeSpan.FromMinutes(Math.Round(pdblHours * 60, MidpointRounding.AwayFromZero))
        End Function
    End Class

End Namespace
