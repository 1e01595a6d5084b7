' Event argument types for workflow results: progress flag, permission outcome, found documents,
' error flag and state transitions.
Namespace Workflow
Public Class WfInProgressEventArgs
    Inherits EventArgs

#Region "Properties"

    Public Property InProgress As Boolean

#End Region

End Class


Public Class WfPermissionEventArgs
    Inherits EventArgs

#Region "Properties"

    Public Property PermissionGranted As Boolean

#End Region

End Class


Public Class WfDocsEventArgs
    Inherits EventArgs

#Region "Properties"

    ''' <summary>
    ''' Stays Nothing unless the raiser assigns a list.
    ''' </summary>
    Public Property Docs As List(Of String)

#End Region

End Class


Public Class WfErrorEventArgs
    Inherits EventArgs

#Region "Properties"

    Public Property [Error] As Boolean

#End Region

End Class


''' <summary>
''' Describes one transition: the trigger's name plus the states before and after it.
''' </summary>
Public Class WfAppStateTransitionEventArgs
    Inherits EventArgs

#Region "Properties"

    Public Property TriggerName As String

    Public Property SourceState As WfAppState

    Public Property DestState As WfAppState

#End Region

End Class

End Namespace
