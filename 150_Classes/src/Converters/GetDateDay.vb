' Formats a DateTime as its two-digit day plus a dot, so the 5th becomes "05."; other values pass
' through unchanged, and ConvertBack throws.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetDateDay
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is DateTime Then
			Return CDate(value).ToString("dd") & "."
		Else
			Return value
		End If

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
