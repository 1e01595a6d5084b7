' Disposable scope contract, usable in Using blocks, exposing one Complete operation.
Namespace Common.VB.Classes.Transactions
Public Interface ITransactionScope
    Inherits IDisposable

    Sub Complete()

End Interface
End Namespace
