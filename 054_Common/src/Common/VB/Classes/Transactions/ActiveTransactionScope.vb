Imports ta = System.Transactions

Namespace Common.VB.Classes.Transactions
''' <summary>
''' Takes ownership of the passed scope and disposes it. Disposing without Complete rolls the
''' transaction back.
''' </summary>
Public Class ActiveTransactionScope
	Implements ITransactionScope

	Private _TransactionScope As ta.TransactionScope

	Public Sub New(ByVal pTransactionScope As ta.TransactionScope)
		_TransactionScope = pTransactionScope
	End Sub

	Public Sub Complete() Implements ITransactionScope.Complete
		_TransactionScope.Complete()
	End Sub

#Region " IDisposable Support "

	Private disposedValue As Boolean	' Dient zur Erkennung überflüssiger Aufrufe.

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				_TransactionScope.Dispose()
			End If
			' After Dispose the scope is gone, so Complete must not be called afterwards.
			_TransactionScope = Nothing
		End If
		Me.disposedValue = True
	End Sub

	' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
	Public Sub Dispose() Implements ITransactionScope.Dispose
		' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) weiter oben ein.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
End Namespace
