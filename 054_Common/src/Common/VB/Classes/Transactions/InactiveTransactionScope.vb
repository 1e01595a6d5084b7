Namespace Common.VB.Classes.Transactions
''' <summary>
''' Lets callers keep the same Using and Complete pattern when transactions are switched off;
''' nothing is rolled back, so Dispose has nothing to undo.
''' </summary>
Public Class InactiveTransactionScope
	Implements ITransactionScope

	Public Sub Complete() Implements ITransactionScope.Complete
	End Sub

#Region " IDisposable Support "

	Private disposedValue As Boolean	' Dient zur Erkennung überflüssiger Aufrufe.

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
			End If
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
