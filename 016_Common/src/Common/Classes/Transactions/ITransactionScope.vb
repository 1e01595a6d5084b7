' Disposable scope contract exposing Complete, shaped like System.Transactions.TransactionScope.
Imports System.Transactions

Namespace Common.Classes.Transactions
  Public Interface ITransactionScope
    Inherits IDisposable

    Sub Complete()

  End Interface
End Namespace
