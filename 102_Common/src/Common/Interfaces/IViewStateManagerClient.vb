' Contract for objects that expose a ViewStateManager instance.
Namespace Common.Interfaces
Public Interface IViewStateManagerClient
	ReadOnly Property VSM As Common.Classes.ViewStateManager.ViewStateManager
End Interface
End Namespace
