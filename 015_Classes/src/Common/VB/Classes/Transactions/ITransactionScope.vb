' Declares a disposable scope with a single Complete method, so implementations fit a Using block.
Namespace Common.VB.Classes.Transactions
    Public Interface ITransactionScope
        Inherits IDisposable

        Sub Complete()
    End Interface
End Namespace
