' Declares a disposable scope that callers can mark as finished through Complete.
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
	Public Interface ITransactionScope
		Inherits IDisposable

		Sub Complete()
	End Interface
End Namespace
