Imports System.Globalization
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Common.VB.Converters
    ''' <summary>
    ''' Converts image data (PNG, JPEG ... as a Byte array) to a BitmapImage; no data, or data that is no image, gives
    ''' FallbackValue (the weather icons of 119 and 059 use it with na.png).
    ''' </summary>
    Public Class ByteArrayToImageConverter
        Implements IValueConverter

        Public Property FallbackValue As Object

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim abytData = TryCast(value, Byte())
            If abytData Is Nothing OrElse abytData.Length = 0 Then Return FallbackValue
            Try
                Dim bmp As New BitmapImage
                bmp.BeginInit()
                bmp.CacheOption = BitmapCacheOption.OnLoad
                bmp.StreamSource = New MemoryStream(abytData)
                bmp.EndInit()
                bmp.Freeze()
                Return bmp
            Catch ex As Exception
                Return FallbackValue
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
