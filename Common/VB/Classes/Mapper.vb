Imports System.Reflection

Namespace Common.VB.Classes
''' <summary>
''' Copies property values between objects by name, over the properties that TFrom and TTo declare
''' (so an interface type maps exactly the members of that interface).
''' </summary>
Public Class Mapper

    Public Shared Sub Map(Of TFrom, TTo)(pFrom As TFrom, pTo As TTo, Optional penuBindingAttr As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
        If pFrom Is Nothing Then Throw New ArgumentNullException(NameOf(pFrom))
        If pTo Is Nothing Then Throw New ArgumentNullException(NameOf(pTo))
        Dim lisTo = GetType(TTo).GetProperties(penuBindingAttr).Where(Function(pi) pi.CanWrite).ToList()
        For Each piFrom As PropertyInfo In GetType(TFrom).GetProperties(penuBindingAttr).Where(Function(pi) pi.CanRead AndAlso pi.GetIndexParameters().Length = 0)
            Dim piTo As PropertyInfo = lisTo.FirstOrDefault(Function(pi) String.Equals(pi.Name, piFrom.Name, StringComparison.InvariantCultureIgnoreCase))
            If piTo IsNot Nothing AndAlso piTo.PropertyType.IsAssignableFrom(piFrom.PropertyType) Then
                piTo.SetValue(pTo, piFrom.GetValue(pFrom, Nothing), Nothing)
            End If
        Next
    End Sub

End Class
End Namespace
