' Event data naming the control whose content should be selected in full, fixed at construction.
Namespace Callbacks
Public Class SelectAllEventArgs
    Private _ControlName As String
    Public ReadOnly Property ControlName As String
        Get
            Return _ControlName
        End Get
    End Property
    Public Sub New(controlName As String)
        _ControlName = controlName
    End Sub
End Class
End Namespace
