' Wraps a generic List(Of Kategorie) behind COM-visible members. Add, Clear, Remove and RemoveAt
' pass straight through to the list, and Count and Item read from it.
Option Strict On
Option Explicit On
Option Infer On

Namespace Dokumentenmanagement.Interop
''' <summary>
''' INTEROP-Objekt!!!! -- dieses Objekt muss immer COM-kompatibel sein!!
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<Microsoft.VisualBasic.ComClass("87f8f20b-be9d-4d7b-9c7b-4b9b67a31e36", "a1677dc1-2c0f-4118-9cd3-e47410c81976", "29406116-f93a-4194-bb29-78decbaee294")>
Public Class KategorieList
    Implements Common.VB.Interfaces.IListInterop(Of Kategorie)

    Private _List As New System.Collections.Generic.List(Of Kategorie)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Zero-based; an index below 0 or not less than Count throws ArgumentOutOfRangeException from
    ''' List.
    ''' </summary>
    Public ReadOnly Property Item(pintIndex As Integer) As Kategorie
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    ''' <summary>
    ''' Accepts Nothing and duplicates, as List does.
    ''' </summary>
    Public Sub Add(ByVal pItem As Kategorie) Implements Common.VB.Interfaces.IListInterop(Of Kategorie).Add
        _List.Add(pItem)
    End Sub

    Public Sub Clear() Implements Common.VB.Interfaces.IListInterop(Of Kategorie).Clear
        _List.Clear()
    End Sub

    ''' <summary>
    ''' Removes the first entry equal to pItem, compared by reference since Kategorie does not
    ''' override Equals. Returns False if nothing matches.
    ''' </summary>
    Public Function Remove(ByVal pItem As Kategorie) As Boolean Implements Common.VB.Interfaces.IListInterop(Of Kategorie).Remove
        Return _List.Remove(pItem)
    End Function

    Public Sub RemoveAt(ByVal pintIndex As Integer) Implements Common.VB.Interfaces.IListInterop(Of Kategorie).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub
End Class
End Namespace
