' Declares a disposable scope that also offers Complete; implementations define what completing
' and disposing do.
Namespace Common.VB.Classes.Transactions
    Public Interface ITransactionScope
        Inherits IDisposable
        Sub Complete()
    End Interface
End Namespace
