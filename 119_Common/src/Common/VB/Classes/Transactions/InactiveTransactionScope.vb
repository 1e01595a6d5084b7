Namespace Common.VB.Classes.Transactions

	''' <summary>
	''' Used when transactions are disabled. Complete and Dispose do nothing, so callers keep the
	''' same Complete and Dispose pattern without creating any transaction.
	''' </summary>
	Public Class InactiveTransactionScope
		Implements ITransactionScope

		Public Sub Complete() Implements ITransactionScope.Complete

		End Sub

#Region "IDisposable Support"

		Private disposedValue As Boolean	' Dient zur Ermittlung redundanter Aufrufe

		''' <summary>
		''' Releases unmanaged and - optionally - managed resources.
		''' </summary>
		''' <param name="disposing"><b>True</b> to release both managed and unmanaged resources; <b>False</b> to release only unmanaged resources.</param>
		Protected Overridable Sub Dispose(disposing As Boolean)

			If Not Me.disposedValue Then

				If disposing Then

				End If

			End If
			Me.disposedValue = True

		End Sub

		''' <summary>
		''' Releases all resources used by the object.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose

			' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der obigen Dispose(bool disposing)-Überladung ein.
			Dispose(True)
			GC.SuppressFinalize(Me)

		End Sub

#End Region

	End Class

End Namespace
