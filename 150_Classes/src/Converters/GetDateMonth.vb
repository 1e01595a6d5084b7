' Returns a month label for DateTime values and passes anything else through unchanged;
' ConvertBack throws.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetDateMonth
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is DateTime Then
			Dim datDate = CDate(value)
			' Only the first day of a month yields its two-digit month with a dot, such as "03."
			' for the 1st of March; every other day gives an empty string, so the label appears
			' once per month.
			If DatePart(DateInterval.Day, datDate) = 1 Then
				Return datDate.ToString("MM") & "."
			Else
				Return ""
			End If
		Else
			Return value
		End If

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
