' Declares a disposable scope contract that adds a single Complete method.
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
	Public Interface ITransactionScope
		Inherits IDisposable
		Sub Complete()
	End Interface
End Namespace
