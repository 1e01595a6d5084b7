Imports System.Transactions

Namespace Common.Classes.Transactions
''' <summary>
''' Wraps a real TransactionScope. Disposing it without a prior Complete rolls the transaction back.
''' </summary>
Public Class ActiveTransactionScope : Implements ITransactionScope
  Private _TransactionScope As TransactionScope

  Public Sub New(pTransactionScope As TransactionScope)
    _TransactionScope = pTransactionScope
  End Sub

  Public Sub Complete() Implements ITransactionScope.Complete
    ' Valid only before Dispose; afterwards the field is Nothing.
    _TransactionScope.Complete()
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean

  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Repeated Dispose calls do nothing, so the inner scope is disposed at most once.
    If Not Me.disposedValue Then
      If disposing Then
        _TransactionScope.Dispose()
      End If
      _TransactionScope = Nothing
    End If
    Me.disposedValue = True
  End Sub

  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in Dispose(disposing As Boolean) ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
