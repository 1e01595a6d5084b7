' Disposable scope contract that adds only a Complete method.
Namespace Common.VB.Classes.Transactions
    Public Interface ITransactionScope
        Inherits IDisposable

        Sub Complete()

    End Interface
End Namespace
