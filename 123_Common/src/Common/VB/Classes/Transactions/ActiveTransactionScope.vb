' Wraps a System.Transactions TransactionScope behind ITransactionScope, forwarding Complete and
' disposing the wrapped scope once. As with TransactionScope itself, Complete must come before
' Dispose, and disposing without it rolls the transaction back.
Imports System
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
Public Class ActiveTransactionScope
    Implements ITransactionScope

    Private _TransactionScope As TransactionScope

    Public Sub New(pTransactionScope As TransactionScope)
        _TransactionScope = pTransactionScope
    End Sub


    Public Sub Complete() Implements ITransactionScope.Complete
        _TransactionScope.Complete()
    End Sub


#Region " Dispose "

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _TransactionScope.Dispose()
            End If

            ' The reference is cleared on the first call, and the flag set below makes every later
            ' Dispose do nothing.
            _TransactionScope = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in der Methode "Dispose(disposing As Boolean)" Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
