Imports System.Transactions

Namespace Common.VB.Classes.Transactions
    ''' <summary>
    ''' Wraps a TransactionScope. Work is committed only if Complete is called before Dispose;
    ''' disposing without Complete rolls back.
    ''' </summary>
    Public Class ActiveTransactionScope
        Implements ITransactionScope

#Region " Fields "

        Private _TransactionScope As TransactionScope

#End Region 'Fields

#Region " Constructors "

        Public Sub New(pTransactionScope As TransactionScope)
            _TransactionScope = pTransactionScope
        End Sub

#End Region 'Constructors

#Region " Methods "

        Sub Complete() Implements ITransactionScope.Complete
            _TransactionScope.Complete()
        End Sub

#End Region 'Methods

#Region "IDisposable-Implementierung"

        Private disposedValue As Boolean ' Zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Guards against a second Dispose, which would use the scope after it has been set to
            ' Nothing.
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
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode Dispose(ByVal disposing As Boolean) weiter oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class
End Namespace
