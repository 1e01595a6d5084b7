' Labels Mondays with their week number plus a dot, such as "12."; every other day and every
' non-Date value gives an empty string.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetKWShort
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is Date Then
			Dim datDate = CDate(value)
			' Weekday counts Sunday as 1 by default, so Monday is 2, matching
			' FirstDayOfWeek.Monday; the week number uses Monday-start weeks with a four-day first
			' week.
			If Weekday(datDate) = FirstDayOfWeek.Monday Then
				Dim strKW = DatePart(DateInterval.WeekOfYear, datDate, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays).ToString
				Return strKW & "."
			End If
		End If

		Return ""

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
