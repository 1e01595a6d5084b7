' Minimal mutable-list contract: add, clear, remove by item or index.
Namespace Common.VB.Interfaces
Public Interface IListInterop(Of T)
    Sub Add(pItem As T)
    Sub Clear()
    Function Remove(pItem As T) As Boolean
    Sub RemoveAt(pintIndex As Integer)
End Interface
End Namespace
