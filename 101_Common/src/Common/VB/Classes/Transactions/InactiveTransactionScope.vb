Namespace Common.VB.Classes.Transactions
''' <summary>
''' Complete and Dispose do nothing here, so callers keep the same Using/Complete pattern when
''' transaction scopes are disabled, and nothing is ever rolled back.
''' </summary>
Public Class InactiveTransactionScope
    Implements ITransactionScope

    Public Sub Complete() Implements ITransactionScope.Complete

    End Sub


   ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
