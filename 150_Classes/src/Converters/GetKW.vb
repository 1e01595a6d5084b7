' Turns a bound date into a week-number label, only for Mondays; other days and non-date values
' give an empty string, and conversion back is unsupported.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetKW
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is Date Then
			Dim datDate = CDate(value)
			' Only Mondays are labelled, with the same week rule as GetKWShort. Week 7 gives
			' "7.KW".
			If Weekday(datDate) = FirstDayOfWeek.Monday Then
				' Weeks start on Monday, and week 1 is the first week with at least four days in
				' the new year.
				Dim strKW = DatePart(DateInterval.WeekOfYear, datDate, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays).ToString
				Return strKW & ".KW"
			End If
		End If

		Return ""

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
