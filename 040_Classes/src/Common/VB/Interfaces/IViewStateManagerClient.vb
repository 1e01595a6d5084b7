' Lets a type expose its ViewStateManager through the read-only VSM property.
Imports Common.VB.Classes

Namespace Common.VB.Interfaces
    Public Interface IViewStateManagerClient
        ReadOnly Property VSM As ViewStateManager.ViewStateManager
    End Interface
End Namespace
