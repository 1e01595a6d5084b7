' Maps a Date to its German weekday name; non-Date values are returned unchanged, and ConvertBack
' throws.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetWeekDayLong
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If Not TypeOf value Is Date Then
			Return value
		Else
			' With Sunday as the first day, Weekday returns 1 for Sunday through 7 for Saturday,
			' the same numbers as the FirstDayOfWeek members, so each Case matches its own day;
			' for example, a Wednesday gives 4 and becomes "Mittwoch".
			Select Case Weekday(CDate(value), FirstDayOfWeek.Sunday)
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
				Case Else
					Return value
			End Select
		End If

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
