Imports System.Windows.Data

''' <summary>
''' Kehrt den gegebenen boolschen Vergleich um.  Kann verwendet werden, um onzulässige Eingabefelder ausgrauen zu lassen.
''' </summary>
<ValueConversion(GetType(Boolean), GetType(Boolean))>
Public Class InverseBooleanConverter
   Implements IValueConverter

   ''' <summary>
   ''' Only a Boolean target gets a value; any other target type yields Nothing. A null value is
   ''' read as False, so it shows as True.
   ''' </summary>
   Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      If targetType IsNot GetType(Boolean) Then
         Return Nothing
      End If
      Return Not CBool(value)
   End Function

   Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' One-way bindings only.
      Throw New NotSupportedException()
   End Function

End Class
