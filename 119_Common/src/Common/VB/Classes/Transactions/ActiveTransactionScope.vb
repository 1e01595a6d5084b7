Imports System.Transactions

Namespace Common.VB.Classes.Transactions

	''' <summary>
	''' Lets callers use one ITransactionScope pattern (Complete, then Dispose) whether transactions
	''' are enabled or not; this variant wraps a real System.Transactions scope.
	''' </summary>
	Public Class ActiveTransactionScope
		Implements ITransactionScope

		Private _TransactionScope As TransactionScope

#Region "Constructors"

		''' <summary>
		''' Initializes a new instance of the <see cref="ActiveTransactionScope"/> class.
		''' </summary>
		''' <param name="pTransactionScope">The p _ transaction scope.</param>
		Public Sub New(ByVal pTransactionScope As TransactionScope)

			_TransactionScope = pTransactionScope

		End Sub

#End Region

		Public Sub Complete() Implements ITransactionScope.Complete

			_TransactionScope.Complete()

		End Sub

#Region "IDisposable Support"

		Private disposedValue As Boolean	' Dient zur Ermittlung redundanter Aufrufe

		''' <summary>
		''' Releases unmanaged and - optionally - managed resources.
		''' </summary>
		''' <param name="disposing"><b>True</b> to release both managed and unmanaged resources; <b>False</b> to release only unmanaged resources.</param>
		Protected Overridable Sub Dispose(disposing As Boolean)

			' Repeated Dispose calls do nothing, so the wrapped scope is disposed only once.
			If Not Me.disposedValue Then

				If disposing Then

					' If Complete was not called first, disposing the wrapped scope rolls the
					' transaction back.
					_TransactionScope.Dispose()

				End If

				_TransactionScope = Nothing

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
