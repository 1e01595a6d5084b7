' Formats a DateTime as day and month with a trailing dot, preceded by one space, so the 5th of
' March becomes " 05.03."; other values pass through unchanged.
Imports System.Globalization
Imports System.Windows.Data
Namespace Converters

Public Class GetDateShort
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If TypeOf value Is DateTime Then
			Dim dat = CType(value, DateTime)
            Return Space(1) & dat.ToString("dd.MM.")
        Else
			Return value
		End If

	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
