' Lets WPF bindings show a System.Drawing.Icon by converting it to a BitmapSource; converting back
' is not supported and throws.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Drawing
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports System.Windows

Namespace Common.VB.Converters
Public Class IconToImageSourceConverter
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		Dim icon As Icon = TryCast(value, Icon)
		If (IsNothing(icon)) Then Return Nothing

		' Copies the whole icon from its native handle at its own size; non-Icon input has already
		' returned Nothing above.
		Return Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
	End Function
	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function

End Class
End Namespace
