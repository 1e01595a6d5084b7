' Declares a disposable scope whose work is confirmed by calling Complete before it is disposed.
Namespace Common.VB.Classes.Transactions

    Public Interface ITransactionScope
        Inherits IDisposable

        Sub Complete()

    End Interface

End Namespace
