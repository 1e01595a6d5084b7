' Returns the text of an enum value's DescriptionAttribute, or the value's name when it has none;
' for example, Action.Update gives "Datenbanken Aktualisieren".
Imports System.ComponentModel

Namespace Common.VB.ExtensionMethods

  Public Module EnumExtensions

    Public Function GetEnumDescription(penuEnum As [Enum]) As String
      Dim attributes As DescriptionAttribute() = CType(penuEnum.GetType().GetField(penuEnum.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

      If attributes.Length > 0 Then
        Return attributes(0).Description
      Else
        Return penuEnum.ToString()
      End If
    End Function

  End Module

End Namespace
