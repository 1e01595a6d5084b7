' Maps a bound date to a German weekday abbreviation for display and passes any non-date value
' through unchanged; it works one way only.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetWeekDay
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If Not TypeOf value Is Date Then
			Return value
		Else
			' Same numbering as GetWeekDayLong, with German abbreviations that end in a dot. The
			' Else branch cannot be reached for a date.
			Select Case Weekday(CDate(value), FirstDayOfWeek.Sunday)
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
				Case Else
					Return value
			End Select
		End If

	End Function

	''' <summary>
	''' Throws, so a binding that uses this converter must not write back to its source.
	''' </summary>
	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
