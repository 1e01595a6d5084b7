' Event data carrying the Boolean outcome a dialog closes with; it is fixed at construction and
' read-only afterwards.
Namespace Callbacks
Public Class CloseDialogEventArgs
    Inherits EventArgs
    Private _DialogResult As Boolean
    Public ReadOnly Property DialogResult As Boolean
        Get
            Return _DialogResult
        End Get
    End Property
    Public Sub New(dialogResult As Boolean)
        MyBase.New()
        _DialogResult = dialogResult
    End Sub
End Class
End Namespace
