Imports System.Transactions

Namespace Common.VB.Classes.Transactions
''' <summary>
''' Wraps a real TransactionScope; callers must call Complete before Dispose, otherwise disposing
''' rolls the transaction back.
''' </summary>
Public Class ActiveTransactionScope
    Implements ITransactionScope

    Private _TransactionScope As TransactionScope

    Public Sub New(ByVal pTransactionScope As TransactionScope)
        _TransactionScope = pTransactionScope
    End Sub

    Public Sub Complete() Implements ITransactionScope.Complete
        _TransactionScope.Complete()
    End Sub


   ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _TransactionScope.Dispose()
            End If

            ' The field is cleared after disposal, so calling Complete after Dispose throws a
            ' NullReferenceException.
            _TransactionScope = Nothing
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
