' Event data wrapping an exception passed on to a handler; it is set once in the constructor.
Namespace Callbacks
Public Class HandleExceptionEventArgs
    Private _Exception As Exception
    Public ReadOnly Property Exception As Exception
        Get
            Return _Exception
        End Get
    End Property
    Public Sub New(exception As Exception)
        _Exception = exception
    End Sub
End Class
End Namespace
