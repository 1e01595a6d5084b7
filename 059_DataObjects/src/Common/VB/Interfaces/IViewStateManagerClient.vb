' Marks types that expose their ViewStateManager through the read-only VSM property.
Namespace Common.VB.Interfaces

    Public Interface IViewStateManagerClient

        ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager

    End Interface

End Namespace
