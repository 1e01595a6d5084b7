Imports System.Transactions

Namespace Common.VB.Classes.Transactions
    ''' <summary>
    ''' Used when scopes are disabled. Complete and Dispose do nothing, so work runs without a
    ''' transaction.
    ''' </summary>
    Public Class InactiveTransactionScope
        Implements ITransactionScope

        Sub Complete() Implements ITransactionScope.Complete

        End Sub

#Region "IDisposable-Implementierung"

        Private disposedValue As Boolean ' Zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' No resources are held, so only the disposed flag is kept.
            If Not Me.disposedValue Then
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
