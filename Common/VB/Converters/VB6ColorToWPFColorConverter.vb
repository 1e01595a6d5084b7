Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Common.VB.Converters
    ''' <summary>
    ''' Converts a VB6 colour number (RGB(r, g, b) = r + g * 256 + b * 65536, red in the lowest byte)
    ''' to an opaque WPF Color, and back.
    ''' </summary>
    Public Class VB6ColorToWPFColorConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim intColor As Integer = CInt(value)
            Return Color.FromRgb(CByte(intColor And &HFF), CByte((intColor >> 8) And &HFF), CByte((intColor >> 16) And &HFF))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim clr As Color = CType(value, Color)
            Return CInt(clr.R) + CInt(clr.G) * 256 + CInt(clr.B) * 65536
        End Function

    End Class
End Namespace
