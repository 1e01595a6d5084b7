Imports System.Globalization
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Common.VB.Converters
    ''' <summary>
    ''' Turns picture bytes (e.g. a weather icon) into an image; empty or unreadable bytes give FallbackValue.
    ''' </summary>
    Public Class ByteArrayToImageConverter
        Implements IValueConverter

        Public Property FallbackValue As Object

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim bytes = TryCast(value, Byte())
            If bytes Is Nothing OrElse bytes.Length = 0 Then Return FallbackValue
            Try
                Dim image As New BitmapImage()
                image.BeginInit()
                image.CacheOption = BitmapCacheOption.OnLoad
                image.StreamSource = New MemoryStream(bytes)
                image.EndInit()
                Return image
            Catch ex As Exception
                Return FallbackValue
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
