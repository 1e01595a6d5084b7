' WPF value converters that turn a Date into German-style display text for calendar headers: day,
' month, short date, calendar week and weekday names, plus a numeric week number. Every converter
' here is one-way: ConvertBack throws NotImplementedException, so bindings must not write back.
' Most pass non-Date input through unchanged, but GetKW and GetKWShort return an empty string
' instead.
Imports System.Windows.Data


Namespace Converters
Public Class GetDateDay
    Implements IValueConverter

    ''' <summary>
    ''' Two-digit day with a trailing dot, e.g. the 5th becomes "05."; the culture argument is not
    ''' used.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            Return CType(value, Date).ToString("dd") & "."
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetDateMonth
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        If TypeOf value Is Date Then
            ' On the first of a month the result is the two-digit month with a dot, e.g. the first
            ' of March gives "03."; every other day yields an empty string, so only month starts
            ' are labelled.
            Dim dat As Date = CType(value, Date)
            'Month anzeigen wenn Day = 1
            If DatePart(DateInterval.Day, dat) = 1 Then
                Return dat.ToString("MM") & "."
            End If
            Return "" 'new Day, but not the first
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetDateShort
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            Dim dat As Date = CType(value, Date)
            ' Space(1) prepends one blank, so the 5th of March reads " 05.03."; the dots are
            ' literal characters in the custom format.
            Return Space(1) & dat.ToString("dd.MM.")
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetDayFromDate
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            ' Same day digits as GetDateDay but without the dot, e.g. "05".
            Return CType(value, Date).ToString("dd")
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetKW
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            ' Weekday without a second argument counts Sunday as 1, so a Monday yields 2, which
            ' equals FirstDayOfWeek.Monday.
            Dim dat As Date = CType(value, Date)
            'KW anzeigen nur wenn Montag
            If Weekday(dat) = FirstDayOfWeek.Monday Then
                ' Weeks start on Monday and week 1 is the first with at least four days in the new
                ' year; a Monday in week 10 shows "10.KW".
                Return DatePart(DateInterval.WeekOfYear, dat, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays).ToString & ".KW"
            End If
        End If
        ' Non-dates and every day other than Monday give an empty string, so only the first column
        ' of a week carries the label.
        Return ""
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetKWShort
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            Dim dat As Date = CType(value, Date)
            'KW anzeigen nur wenn Montag
            If Weekday(dat) = FirstDayOfWeek.Monday Then
                ' Same week rule and Monday-only check as GetKW, but the suffix is a bare dot,
                ' e.g. "10.".
                Return DatePart(DateInterval.WeekOfYear, dat, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays).ToString & "."
            End If
        End If
        Return ""
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetWeekDay
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            ' Weekday uses its default Sunday-first numbering (Sunday 1 to Saturday 7), which
            ' matches the FirstDayOfWeek values in the cases, so all seven days are covered and
            ' the final return is reached only for non-dates.
            Select Case Weekday(value)
                Case FirstDayOfWeek.Monday
                    Return "Mo."
                Case FirstDayOfWeek.Tuesday
                    Return "Di."
                Case FirstDayOfWeek.Wednesday
                    Return "Mi."
                Case FirstDayOfWeek.Thursday
                    Return "Do."
                Case FirstDayOfWeek.Friday
                    Return "Fr."
                Case FirstDayOfWeek.Saturday
                    Return "Sa."
                Case FirstDayOfWeek.Sunday
                    Return "So."
            End Select
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class GetWeekDayLong
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            ' Same mapping as GetWeekDay, with full German day names instead of two-letter
            ' abbreviations.
            Select Case Weekday(value)
                Case FirstDayOfWeek.Monday
                    Return "Montag"
                Case FirstDayOfWeek.Tuesday
                    Return "Dienstag"
                Case FirstDayOfWeek.Wednesday
                    Return "Mittwoch"
                Case FirstDayOfWeek.Thursday
                    Return "Donnerstag"
                Case FirstDayOfWeek.Friday
                    Return "Freitag"
                Case FirstDayOfWeek.Saturday
                    Return "Samstag"
                Case FirstDayOfWeek.Sunday
                    Return "Sonntag"
            End Select
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
Public Class DateTimeToWeekNumber
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then
            Dim dat As Date = CType(value, Date)
            ' Returns an Integer rather than text; weeks start on Sunday here, so a Sunday is
            ' counted with the days after it, while GetKW counts it with the Monday before it.
            Return New Globalization.GregorianCalendar().GetWeekOfYear(dat, Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Sunday)
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
