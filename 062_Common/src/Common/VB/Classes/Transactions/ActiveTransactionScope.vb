Imports System.Transactions

Namespace Common.VB.Classes.Transactions
''' <summary>
''' Takes ownership of the given TransactionScope and disposes it in Dispose. Disposing without
''' Complete rolls the transaction back.
''' </summary>
Public Class ActiveTransactionScope
    Implements ITransactionScope

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So Redundanzen zu erkennen

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' A second Dispose call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Me._TransactionScope.Dispose()
            End If

            Me._TransactionScope = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode nur in der Dispose(disposing As Boolean)-Methode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private _TransactionScope As TransactionScope

    Public Sub New(pTransactionScope As TransactionScope)
        Me._TransactionScope = pTransactionScope
    End Sub


    ''' <summary>
    ''' Complete must be called before Dispose, because Dispose sets the scope to Nothing.
    ''' </summary>
    Public Sub Complete() Implements ITransactionScope.Complete
        Me._TransactionScope.Complete()
    End Sub
End Class
End Namespace
