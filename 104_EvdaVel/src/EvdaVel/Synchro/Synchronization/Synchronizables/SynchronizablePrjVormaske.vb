' Wraps the local PrjVormaske entity for synchronization, using EDatum and BDatum as creation and
' edit times and PrjRepNr as its key.
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizablePrjVormaske
    Inherits SynchronizableAdapter(Of Common.VB.Data.Entities.PrjVormaske)

    Public Overrides ReadOnly Property CreationDate As Date
        Get
            ' Missing dates fall back to Date.MinValue.
            Return If(Me.Entity.EDatum, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property ID As Integer
        Get
            Return Me.Entity.RecordNr
        End Get
    End Property

    Public Overrides ReadOnly Property ModificationDate As Date
        Get
            Return If(Me.Entity.BDatum, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueIdentifier As String
        Get
            ' The PrjNr= prefix matches the key that SynchronizableWebProjekt builds for a
            ' non-repair project, for example PrjNr=4711.
            Return $"PrjNr={Me.Entity.PrjRepNr}"
        End Get
    End Property

    Public Sub New(pEntity As Common.VB.Data.Entities.PrjVormaske)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
