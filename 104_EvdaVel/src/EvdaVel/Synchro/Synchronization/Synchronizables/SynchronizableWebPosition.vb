' Wraps the web WebPosition model for synchronization, exposing ID_Position, its timestamps and
' the same key format as the local position wrapper.
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableWebPosition
    Inherits SynchronizableAdapter(Of WebPosition)


    Public Overrides ReadOnly Property CreationDate As Date
        Get
            ' Null timestamps map to Date.MinValue.
            Return If(Me.Entity.ErstelltAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property ID As Integer
        Get
            Return Me.Entity.ID_Position
        End Get
    End Property

    Public Overrides ReadOnly Property ModificationDate As Date
        Get
            Return If(Me.Entity.BearbeitetAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueIdentifier As String
        Get
            ' Identical to the SynchronizableProjektPosition template; for example, Variante 3
            ' renders as Variante=3 under the D format.
            Return $"PrjNr={Me.Entity.PrjNr}|Variante={Me.Entity.Variante:D}|Schluessel={Me.Entity.Schluessel}"
        End Get
    End Property

    Public Sub New(pEntity As WebPosition)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
