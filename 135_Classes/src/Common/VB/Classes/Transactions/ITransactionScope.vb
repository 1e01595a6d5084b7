' Declares a disposable scope that also offers a parameterless Complete method.
Namespace Common.VB.Classes.Transactions
Public Interface ITransactionScope
    Inherits IDisposable

    Sub Complete()

End Interface
End Namespace
