' Scope contract that callers dispose after use and can mark with Complete.
Namespace Common.VB.Classes.Transactions
Public Interface ITransactionScope
	Inherits IDisposable

	Sub Complete()

End Interface
End Namespace
