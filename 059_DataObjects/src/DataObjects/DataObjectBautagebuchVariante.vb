' Holds a text and a number that raise change notifications through the inherited base class. A
' notification is raised only when a set really changes the stored value.
Imports Common.VB.Classes

Namespace DataObjects
    Public Class DataObjectBautagebuchVariante
        Inherits PropertyChangedBase

        ''' <summary>
        ''' This constant is passed to OnPropertyChanged, so listeners can match the property name
        ''' without repeating a string literal.
        ''' </summary>
        Public Const BezeichnungPropertyName As String = "Bezeichnung"
        Private _Bezeichnung As String = ""

        Public Const NrPropertyName As String = "Nr"
        Private _Nr As Integer = 0

        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string, so the getter never returns Nothing.
                Dim newValue As String = If(value, "")
                If Not String.Equals(newValue, _Bezeichnung) Then
                    _Bezeichnung = newValue
                    OnPropertyChanged(BezeichnungPropertyName)
                End If
            End Set
        End Property

        Public Property Nr As Integer
            Get
                Return _Nr
            End Get
            Set(value As Integer)
                If value <> _Nr Then
                    _Nr = value
                    OnPropertyChanged(NrPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
