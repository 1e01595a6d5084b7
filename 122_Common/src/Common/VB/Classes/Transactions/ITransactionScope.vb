' Disposable scope contract with a single Complete step, suited to Using blocks.
Namespace Common.VB.Classes.Transactions

    Public Interface ITransactionScope
        Inherits IDisposable

        Sub Complete()

    End Interface

End Namespace
