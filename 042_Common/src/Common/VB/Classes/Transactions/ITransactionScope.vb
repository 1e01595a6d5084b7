' Contract for a disposable transaction scope with a single Complete operation.
Namespace Common.VB.Classes.Transactions
Public Interface ITransactionScope
    Inherits IDisposable

#Region "Functions"

    Sub Complete()

#End Region

End Interface
End Namespace
