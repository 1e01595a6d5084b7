' Minimal holder for an integer Index and its Bezeichnung, with no behaviour.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Public Class DataObjectPrjTyp

        Public Property Index As Integer
        Public Property Bezeichnung As String
    End Class
End Namespace
