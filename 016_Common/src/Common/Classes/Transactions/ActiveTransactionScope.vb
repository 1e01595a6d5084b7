' Adapts a System.Transactions.TransactionScope to ITransactionScope so callers can work with
' transactions through the interface. Complete and Dispose forward to the wrapped scope. As with
' TransactionScope, disposing after Complete commits the transaction, and disposing without it
' rolls back.
Namespace Common.Classes.Transactions

Public Class ActiveTransactionScope
    Implements ITransactionScope


#Region "Variablen"

    Private _TransactionScope As System.Transactions.TransactionScope

#End Region


#Region "Konstruktor"

    Sub New(pTransactionScope As System.Transactions.TransactionScope)
        _TransactionScope = pTransactionScope
    End Sub

#End Region


#Region "Interface-Methoden"

    ''' <summary>
    ''' Transactionsscope abschließen
    ''' </summary>
    Public Sub Complete() Implements ITransactionScope.Complete
        _TransactionScope.Complete()
    End Sub

#End Region


#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Disposing the wrapped scope is what ends the transaction. The disposedValue flag
                ' makes a second Dispose call do nothing.
                _TransactionScope.Dispose()
            End If

            _TransactionScope = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class


End Namespace
