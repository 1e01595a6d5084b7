' Gives COM callers an ordered collection of Verzeichnis objects. Each member forwards to one
' private List, so order, duplicates, Nothing items and errors behave as in List(Of T).
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces

Namespace Dokumentenmanagement.Interop

<ComClass(VerzeichnisList.ClassId,
VerzeichnisList.InterfaceId,
VerzeichnisList.EventsId)>
Public Class VerzeichnisList
    Implements IListInterop(Of Verzeichnis)

    Public Const ClassId As String = "c607e1a2-8c43-4d4a-b3d3-d1d59e3cc741"
    Public Const InterfaceId As String = "300f82da-bf76-476a-b70d-ad1c33559a54"
    Public Const EventsId As String = "ccd95e34-2118-4a61-a0ab-a68e93fe1abf"

    Private _List As New List(Of Verzeichnis)

    Readonly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    Public Sub Add(pItem As Verzeichnis) Implements IListInterop(Of Verzeichnis).Add
        _List.Add(pItem)
    End Sub
    Public Sub Clear() Implements IListInterop(Of Verzeichnis).Clear
        _List.Clear()
    End Sub
    ''' <summary>
    ''' Verzeichnis does not override Equals, so this matches by reference. A separate object with
    ''' equal properties is not removed, and the call returns False.
    ''' </summary>
    Public Function Remove(pItem As Verzeichnis) As Boolean Implements IListInterop(Of Verzeichnis).Remove
        Return _List.Remove(pItem)
    End Function
    Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of Verzeichnis).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub
    ''' <summary>
    ''' Indexing is zero-based: with three items, indices 0 to 2 work and 3 throws
    ''' ArgumentOutOfRangeException, as it does for RemoveAt. Count and Item carry no Implements
    ''' clause.
    ''' </summary>
    Readonly Property Item(pintIndex As Integer) As Verzeichnis
        Get
            Return _List(pintIndex)
        End Get
    End Property

End Class
End Namespace
