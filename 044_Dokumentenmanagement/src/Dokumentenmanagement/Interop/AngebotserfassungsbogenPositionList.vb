' Holds AngebotserfassungsbogenPosition items for COM clients in a private List created by the
' constructor. Every member forwards straight to that list, so items keep insertion order and
' neither duplicates nor Nothing are rejected.
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
<ComClass(AngebotserfassungsbogenPositionList.ClassId, AngebotserfassungsbogenPositionList.InterfaceId, AngebotserfassungsbogenPositionList.EventsId)>
Public Class AngebotserfassungsbogenPositionList
    Implements IListInterop(Of AngebotserfassungsbogenPosition)

    Public Const ClassId As String = "cf1dd3d6-e156-4746-a11a-cf21ab01a377"
    Public Const EventsId As String = "5bcbd918-76a1-49f2-919c-cfb1ea742cee"
    Public Const InterfaceId As String = "798922c8-5288-40a3-b52f-e65bae5cb696"

    Private _List As List(Of AngebotserfassungsbogenPosition)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Declared Default, so list(i) works; a zero-based index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(pintIndex As Integer) As AngebotserfassungsbogenPosition
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    Public Sub New()
        _List = New List(Of AngebotserfassungsbogenPosition)
    End Sub

    Public Sub Add(pItem As AngebotserfassungsbogenPosition) Implements IListInterop(Of AngebotserfassungsbogenPosition).Add
        _List.Add(pItem)
    End Sub
    Public Sub Clear() Implements IListInterop(Of AngebotserfassungsbogenPosition).Clear
        _List.Clear()
    End Sub
    ''' <summary>
    ''' Removes the first item equal under the type's default equality and returns False if none is
    ''' found.
    ''' </summary>
    Public Function Remove(pItem As AngebotserfassungsbogenPosition) As Boolean Implements IListInterop(Of AngebotserfassungsbogenPosition).Remove
        Return _List.Remove(pItem)
    End Function
    ''' <summary>
    ''' Later items move down one index, so removing while counting upward skips the next item.
    ''' </summary>
    Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of AngebotserfassungsbogenPosition).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub

End Class
End Namespace
