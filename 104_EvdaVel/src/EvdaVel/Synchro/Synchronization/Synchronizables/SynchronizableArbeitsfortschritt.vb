' Adapts the local Arbeitsfortschritt entity to the synchronizable contract, exposing its record
' number, its creation and edit timestamps and a composite key string.
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableArbeitsfortschritt
    Inherits SynchronizableAdapter(Of Common.VB.Data.Entities.Arbeitsfortschritt)


    Public Overrides ReadOnly Property CreationDate As Date
        Get
            ' A missing timestamp becomes Date.MinValue, so the record counts as older than any
            ' real date.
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
            ' Uses the same template as SynchronizableWebArbeitsfortschritt, so equal field values
            ' on both sides give equal strings. Example:
            ' PrjNr=100|Variante=1|PosSchluessel=A|Tagesdatum in dd.MM.yyyy|Reihenfolge=2.
            Return $"PrjNr={Me.Entity.PrjNr}|Variante={Me.Entity.Variante:D}|PosSchluessel={Me.Entity.PosSchluessel}|Tagesdatum={Me.Entity.Tagesdatum:dd.MM.yyyy}|Reihenfolge={Me.Entity.Reihenfolge:D}"
        End Get
    End Property

    Public Sub New(pEntity As Common.VB.Data.Entities.Arbeitsfortschritt)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
