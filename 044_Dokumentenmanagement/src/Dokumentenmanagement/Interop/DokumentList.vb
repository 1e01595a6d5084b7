' Collects Dokument objects for COM clients in a private List created by the constructor, with
' every member delegating to it in insertion order.
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
<ComClass(DokumentList.ClassId, DokumentList.InterfaceId, DokumentList.EventsId)>
Public Class DokumentList
    Implements IListInterop(Of Dokument)

    Public Const ClassId As String = "2e201c4a-3eaa-43f4-b04c-d5066998c80f"
    Public Const EventsId As String = "67de921c-e64b-4932-b506-d33e59fe6a4d"
    Public Const InterfaceId As String = "822cd85e-7570-4faa-9dcb-419c0ea93045"

    Private _List As List(Of Dokument)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Zero-based and not Default; an index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Item(pintIndex As Integer) As Dokument
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    Public Sub New()
        _List = New List(Of Dokument)
    End Sub

    Public Sub Add(pItem As Dokument) Implements IListInterop(Of Dokument).Add
        _List.Add(pItem)
    End Sub

    Public Sub Clear() Implements IListInterop(Of Dokument).Clear
        _List.Clear()
    End Sub

    ''' <summary>
    ''' Removes only the first entry equal under Dokument's default equality and reports whether one
    ''' was found.
    ''' </summary>
    Public Function Remove(pItem As Dokument) As Boolean Implements IListInterop(Of Dokument).Remove
        Return _List.Remove(pItem)
    End Function

    ''' <summary>
    ''' Shifts later entries down by one, so their indexes change.
    ''' </summary>
    Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of Dokument).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub

End Class
End Namespace
