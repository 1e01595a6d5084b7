' Holds a value together with a WPF Style and has no logic of its own.
Imports System.Windows

Public Class ConditionalStyleRule
    Public Property Value As Object
    Public Property Style As Style
End Class
