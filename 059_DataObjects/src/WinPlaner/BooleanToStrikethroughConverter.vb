Imports System.Windows.Data

Namespace WinPlaner
    ''' <summary>
    ''' True strikes the text through (e.g. a cancelled absence); False and Nothing leave it plain.
    ''' </summary>
    <ValueConversion(GetType(Boolean), GetType(TextDecorationCollection))>
    Public Class BooleanToStrikethroughConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return If(TypeOf value Is Boolean AndAlso CBool(value), TextDecorations.Strikethrough, Nothing)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
