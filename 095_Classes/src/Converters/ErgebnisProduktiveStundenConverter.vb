' Turns a bound BWA object into one display value, the sum of its DiffKostenKalkStunden and
' UeberschussGutStunden; converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data
Imports Classes.DataClasses

Namespace Converters
Public Class ErgebnisProduktiveStundenConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' TryCast gives Nothing for a null or non-BWA value, which is then passed to the target
        ' instead of raising an error.
        Dim Auswert As BWA = TryCast(value, BWA)
        If IsNothing(Auswert) Then
            Return Nothing
        End If

        Return Auswert.DiffKostenKalkStunden + Auswert.UeberschussGutStunden
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Throw New NotImplementedException()
    End Function

End Class
End Namespace
