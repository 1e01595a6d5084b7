' Wraps a List of Angebotserfassungsbogen for COM callers, which cannot use generic collections
' directly. The constructor creates the inner list and every member then delegates to it, so
' entries keep insertion order and duplicates and Nothing are accepted.
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
<ComClass(AngebotserfassungsbogenList.ClassId, AngebotserfassungsbogenList.InterfaceId, AngebotserfassungsbogenList.EventsId)>
Public Class AngebotserfassungsbogenList
    Implements IListInterop(Of Angebotserfassungsbogen)

    Public Const ClassId As String = "9ec136f1-cceb-4661-8431-804ca2d5ac89"
    Public Const EventsId As String = "7edf0311-f838-4bd5-a596-bd369ae1899f"
    Public Const InterfaceId As String = "eff85f59-af6c-49f3-b738-d4e9287aa085"

    Private _List As List(Of Angebotserfassungsbogen)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Default lets callers write list(i); Item and RemoveAt take zero-based indexes and throw
    ''' ArgumentOutOfRangeException outside 0 to Count-1.
    ''' </summary>
    Default Public ReadOnly Property Item(pintIndex As Integer) As Angebotserfassungsbogen
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    Public Sub New()
        _List = New List(Of Angebotserfassungsbogen)
    End Sub

    Public Sub Add(pItem As Angebotserfassungsbogen) Implements IListInterop(Of Angebotserfassungsbogen).Add
        _List.Add(pItem)
    End Sub
    Public Sub Clear() Implements IListInterop(Of Angebotserfassungsbogen).Clear
        _List.Clear()
    End Sub
    ''' <summary>
    ''' Removes only the first matching entry; the type defines no Equals of its own, so matching is
    ''' by reference, and False means nothing was found.
    ''' </summary>
    Public Function Remove(pItem As Angebotserfassungsbogen) As Boolean Implements IListInterop(Of Angebotserfassungsbogen).Remove
        Return _List.Remove(pItem)
    End Function
    Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of Angebotserfassungsbogen).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub

End Class
End Namespace
