Namespace Common.Classes.Transactions
''' <summary>
''' Used when transaction scopes are turned off. Complete and Dispose do nothing, so calling code
''' runs the same way without an ambient transaction.
''' </summary>
Public Class InactiveTransactionScope : Implements ITransactionScope

  Public Sub Complete() Implements ITransactionScope.Complete

  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then

      End If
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
