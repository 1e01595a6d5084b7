' Declares a small indexed list contract: count, read-only indexer, add, clear, and removal by
' item (reporting success as a Boolean) or by index.
Namespace Common.VB.Interfaces
  Public Interface IListInterop(Of T)
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(ByVal pintIndex As Integer) As T
    Sub Add(ByVal pItem As T)
    Sub Clear()
    Function Remove(ByVal pItem As T) As Boolean
    Overloads Sub RemoveAt(Byval pintIndex As Integer)
  End Interface
End Namespace
