Namespace Common.VB.Classes.Transactions
''' <summary>
''' Used when transaction scopes are disabled. Complete and Dispose do nothing, so callers keep one
''' code path, but work is not rolled back.
''' </summary>
Public Class InactiveTransactionScope
    Implements ITransactionScope

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So Redundanzen zu erkennen

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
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

    Public Sub Complete() Implements ITransactionScope.Complete

    End Sub
End Class
End Namespace
