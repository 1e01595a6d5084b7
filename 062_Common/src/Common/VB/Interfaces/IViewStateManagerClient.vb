Imports Common.VB.Classes

Namespace Common.VB.Interfaces
''' <summary>
''' soll verwendet werden, wenn der Inhalt eines Usercontrols durch den Begriff View abgebildet werden kann. Setzt dessen Zustand automatisch beim Start des Programmes zurück
''' </summary>
Public Interface IViewStateManagerClient
    ''' <summary>
    ''' Qualified twice because the class ViewStateManager lives in a namespace of the same name.
    ''' </summary>
    ReadOnly Property VSM As ViewStateManager.ViewStateManager
End Interface
End Namespace
