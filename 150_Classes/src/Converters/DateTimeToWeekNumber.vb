' WPF converter turning a DateTime into its week-of-year number; other values pass through
' unchanged, and ConvertBack throws.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class DateTimeToWeekNumber
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is DateTime Then
			Dim datDate = CType(value, DateTime)
			' Weeks start on Sunday, and week 1 is the first week with at least four days in the
			' new year.
			Return New GregorianCalendar().GetWeekOfYear(datDate, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Sunday)
		Else
			Return value
		End If

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
