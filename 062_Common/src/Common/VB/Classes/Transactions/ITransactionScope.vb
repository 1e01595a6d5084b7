Namespace Common.VB.Classes.Transactions
''' <summary>
''' Elemente mit dieser Schnittstelle können nach angeschlossener erfolgreicher Aktion via <see cref="Complete()"/> aufgelöst werden
''' </summary>
Public Interface ITransactionScope
    Inherits IDisposable

    ''' <summary>
    ''' Call only after the enclosed action has succeeded, before Dispose.
    ''' </summary>
    Sub Complete()
End Interface

End Namespace
