Imports System.ComponentModel

Namespace Common.VB.ExtensionMethods
''' <summary>
''' Modul mit Enum-Hilfsmethoden
''' </summary>
Public Module EnumExtensions

    ''' <summary>
    ''' Expects a single defined member. A combined flags value or an undefined number has no field
    ''' of that name, so GetField returns Nothing.
    ''' </summary>
    Public Function GetEnumDescription(ByVal penuEnum As [Enum]) As String
        ' Metadaten per Reflection auf das Description-Attribute abfragen
        Dim elstrFields = penuEnum.[GetType]().GetField(penuEnum.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False)

        ' Prüfen ob das Attribut gefunden wurde
        If elstrFields.Length > 0 Then
            ' Den Attributwert zurückgeben.
            Return (DirectCast(elstrFields(0), DescriptionAttribute)).Description
        Else
            ' Wenn nicht, den Wert als String zurück geben.
            Return penuEnum.ToString()
        End If
    End Function

End Module
End Namespace
