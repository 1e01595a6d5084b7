' Contract for a disposable scope that also exposes a parameterless Complete.
Namespace Common.VB.Classes.Transactions
Public Interface ITransactionScope
    Inherits IDisposable

    Sub Complete()

End Interface ' ITransactionScope
End Namespace
