Imports System.Runtime.CompilerServices

Namespace Common.VB.ExtensionMethods.CopyExtensionMethodHelpers
  ''' <summary>
  ''' Helper für Datenkopie, verwendet in ObjectExtensions.vb
  ''' </summary>
  ''' <remarks>06.02.2020: von CopyExtensionMethods.vb hierher verschoben</remarks>
  Friend Class ReferenceEqualityComparer : Inherits EqualityComparer(Of Object)

    ''' <summary>
    ''' Matching uses reference identity, so two distinct but equal objects get separate clones. A
    ''' shared instance is cloned once, and cycles end.
    ''' </summary>
    Public Overrides Function Equals(ByVal x As Object, ByVal y As Object) As Boolean
      Return ReferenceEquals(x, y)
    End Function


    Public Overrides Function GetHashCode(ByVal obj As Object) As Integer
      If obj Is Nothing Then
        Return 0
      End If
      Return obj.GetHashCode()
    End Function
  End Class
End Namespace
