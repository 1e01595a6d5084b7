' Wraps the local ProjektPosition entity for synchronization, exposing its record number, its
' creation and edit timestamps and a key built from project, variant and position key.
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableProjektPosition
    Inherits SynchronizableAdapter(Of Common.VB.Data.Entities.ProjektPosition)

    Public Overrides ReadOnly Property CreationDate As Date
        Get
            ' Null timestamps become Date.MinValue.
            Return If(Me.Entity.ErstelltAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property ID As Integer
        Get
            Return Me.Entity.RecordNr
        End Get
    End Property

    Public Overrides ReadOnly Property ModificationDate As Date
        Get
            Return If(Me.Entity.BearbeitetAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueIdentifier As String
        Get
            ' Same template as SynchronizableWebPosition, for example
            ' PrjNr=100|Variante=2|Schluessel=01.02, with Variante formatted by the integer D
            ' format.
            Return $"PrjNr={Me.Entity.PrjNr}|Variante={Me.Entity.Variante:D}|Schluessel={Me.Entity.Schluessel}"
        End Get
    End Property

    Public Sub New(pEntity As Common.VB.Data.Entities.ProjektPosition)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
