' Implemented by types that expose a ViewStateManager, such as Zeitwerte.
Imports Common.VB.Classes.ViewStateManager

Namespace Common.VB.Interfaces

    Public Interface IViewStateManagerClient

        ReadOnly Property VSM As ViewStateManager

    End Interface

End Namespace
