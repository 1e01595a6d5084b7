' Wraps the web WebProjekt model for synchronization, where one web type stands for both ordinary
' projects and repairs.
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Synchronizables
Public Class SynchronizableWebProjekt
    Inherits SynchronizableAdapter(Of WebProjekt)

    Public Overrides ReadOnly Property CreationDate As Date
        Get
            Return If(Me.Entity.ErstelltAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property ID As Integer
        Get
            Return Me.Entity.ID_Projekt
        End Get
    End Property

    Public Overrides ReadOnly Property ModificationDate As Date
        Get
            Return If(Me.Entity.BearbeitetAm, Date.MinValue)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueIdentifier As String
        Get
            ' Reparatur chooses the prefix: with PrjNr 815, a repair gives RepNr=815 and anything
            ' else gives PrjNr=815, matching the RepVormaske and PrjVormaske wrappers.
            Return $"{If(Me.Entity.Reparatur, "Rep", "Prj")}Nr={Me.Entity.PrjNr}"
        End Get
    End Property


    Public Sub New(pEntity As WebProjekt)

        MyBase.New(pEntity)

    End Sub

End Class
End Namespace
