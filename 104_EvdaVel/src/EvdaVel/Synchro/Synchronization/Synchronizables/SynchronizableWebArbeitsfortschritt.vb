' Wraps the web WebArbeitsfortschritt model for synchronization, as the server-side counterpart of
' SynchronizableArbeitsfortschritt.
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableWebArbeitsfortschritt
    Inherits SynchronizableAdapter(Of WebArbeitsfortschritt)


    Public Overrides ReadOnly Property CreationDate As Date
        Get
            Return If(Me.Entity.ErstelltAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property ID As Integer
        Get
            ' This is the web record's own identifier, and the mapping profile never sets it from
            ' the client entity.
            Return Me.Entity.ID_Arbeitsfortschritt
        End Get
    End Property

    Public Overrides ReadOnly Property ModificationDate As Date
        Get
            ' DateTime.MinValue is the same value as the Date.MinValue used by the other wrappers.
            Return If(Me.Entity.BearbeitetAm, DateTime.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueIdentifier As String
        Get
            ' This must keep exactly the client wrapper's template so that equal records produce
            ' equal strings.
            Return $"PrjNr={Me.Entity.PrjNr}|Variante={Me.Entity.Variante:D}|PosSchluessel={Me.Entity.PosSchluessel}|Tagesdatum={Me.Entity.Tagesdatum:dd.MM.yyyy}|Reihenfolge={Me.Entity.Reihenfolge:D}"
        End Get
    End Property

    Public Sub New(pEntity As WebArbeitsfortschritt)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
