Imports System.Globalization
Imports System.Windows.Data

Namespace Classes
''' <summary>
''' "breadBoolToIndex" of MainWindow.xaml: a Boolean setting as the index of a NEIN/JA combo box (False = 0, True = 1) and back.
''' </summary>
Public Class BoolToIndexConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(CBool(If(value, False)), 1, 0)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return CInt(If(value, 0)) = 1
    End Function
End Class
End Namespace
