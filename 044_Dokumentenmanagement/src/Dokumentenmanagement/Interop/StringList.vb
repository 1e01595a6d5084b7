' Gives COM clients a list of strings, kept in a private List that the constructor creates and
' driven only through the delegating members below.
Imports System.Runtime.InteropServices

Namespace Dokumentenmanagement.Interop
<ComClass(StringList.ClassId, StringList.InterfaceId, StringList.EventsId)> _
Public Class StringList
    Implements Common.VB.Interfaces.IListInterop(Of String)

    Public Const ClassId As String = "49b1153c-16e8-4e17-a067-2cd35899dcf1"
    Public Const EventsId As String = "139a2f81-187d-4274-9cee-0a3858a62994"
    Public Const InterfaceId As String = "d0302ebf-442d-4850-b490-6998b7b109ca"

    Private _List As List(Of String)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Zero-based, not Default; an out-of-range index throws ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Item(pintIndex As Integer) As String
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    Public Sub New()
        _List = New List(Of String)
    End Sub

    ''' <summary>
    ''' Nothing and duplicate strings are stored as given.
    ''' </summary>
    Public Sub Add(pItem As String) Implements Common.VB.Interfaces.IListInterop(Of String).Add
        _List.Add(pItem)
    End Sub

    Public Sub Clear() Implements Common.VB.Interfaces.IListInterop(Of String).Clear
        _List.Clear()
    End Sub

    ''' <summary>
    ''' Compares by value with ordinal, case-sensitive equality, so Remove("a") leaves "A" in place;
    ''' only the first match goes.
    ''' </summary>
    Public Function Remove(pItem As String) As Boolean Implements Common.VB.Interfaces.IListInterop(Of String).Remove
        Return _List.Remove(pItem)
    End Function

    Public Sub RemoveAt(pintIndex As Integer) Implements Common.VB.Interfaces.IListInterop(Of String).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub

End Class
End Namespace
