' Holds one Einstellung list, created with the object and exposed read-only: callers can change
' its contents but never replace it.
Namespace Common.VB.Data.Entities

    Public Class EinstellungenBase
        Inherits Classes.PropertyChangedBase

        Private _OriginalEinstellungen As New List(Of Einstellung)

        Public ReadOnly Property OriginalEinstellungen As List(Of Einstellung)
            Get
                Return _OriginalEinstellungen
            End Get
        End Property


    End Class

End Namespace
