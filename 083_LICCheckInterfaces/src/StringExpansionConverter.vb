Imports System.Globalization
Imports System.Windows.Data

Namespace Common.VB.Validators
    ''' <summary>
    ''' Expands the short direction code of a history entry (020 VerlaufUserCtrl, column "Eingang/Ausgang"):
    ''' "E" → "Eingang", "A" → "Ausgang"; any other value is shown as it is.
    ''' </summary>
    Public Class StringExpansionConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Select Case If(value, "").ToString().Trim().ToUpper()
                Case "E" : Return "Eingang"
                Case "A" : Return "Ausgang"
                Case Else : Return value
            End Select
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Select Case If(value, "").ToString()
                Case "Eingang" : Return "E"
                Case "Ausgang" : Return "A"
                Case Else : Return value
            End Select
        End Function
    End Class
End Namespace
