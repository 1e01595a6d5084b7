Namespace Common.Classes.Transactions

''' <summary>
''' Used when transactions are disabled. Complete and Dispose do nothing, so work inside such a
''' scope is never rolled back.
''' </summary>
Public Class InactiveTransactionScope
    Implements ITransactionScope

#Region "Konstruktor"

    Sub New()
        'Dummy-Konstruktor, weil kein TransactionScope bereitgestellt werden kann
    End Sub

#End Region


#Region "Interface-Methoden"

    ''' <summary>
    ''' Methode ´Complete´ ohne Funktion, weil kein TransactionScope verfügbar ist
    ''' </summary>
    Public Sub Complete() Implements ITransactionScope.Complete
    End Sub

#End Region


#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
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
