' Wraps the local RepVormaske entity for synchronization; it mirrors the PrjVormaske wrapper
' except for the key prefix.
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableRepVormaske
    Inherits SynchronizableAdapter(Of Common.VB.Data.Entities.RepVormaske)

    Public Overrides ReadOnly Property CreationDate As Date
        Get
            ' A missing EDatum or BDatum becomes Date.MinValue.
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
            ' The RepNr= prefix matches the key that SynchronizableWebProjekt builds when
            ' Reparatur is set, for example RepNr=815.
            Return $"RepNr={Me.Entity.PrjRepNr}"
        End Get
    End Property

    Public Sub New(pEntity As Common.VB.Data.Entities.RepVormaske)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
