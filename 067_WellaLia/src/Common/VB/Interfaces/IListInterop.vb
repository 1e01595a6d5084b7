' Declares the list operations that the COM-visible list wrappers implement.
Namespace Common.VB.Interfaces
	Public Interface IListInterop(Of T)
		Sub Add(ByVal pItem As T)
		Sub Clear()
		Function Remove(ByVal pItem As T) As Boolean
		Sub RemoveAt(ByVal pintIndex As Integer)
	End Interface

End Namespace
