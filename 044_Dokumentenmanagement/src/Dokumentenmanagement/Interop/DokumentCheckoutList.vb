' Keeps DokumentCheckout entries for COM callers in a private List that the constructor creates;
' each member delegates to it, so insertion order is kept and duplicates are allowed.
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
<ComClass(DokumentCheckoutList.ClassId, DokumentCheckoutList.InterfaceId, DokumentCheckoutList.EventsId)>
Public Class DokumentCheckoutList
    Implements IListInterop(Of DokumentCheckout)

    Public Const ClassId As String = "30f5beb5-b3f0-4767-b4a1-d9a848f946bb"
    Public Const EventsId As String = "6833b830-0742-4124-9b12-2947692eea3a"
    Public Const InterfaceId As String = "fac20e7f-137a-48b0-b0f4-cd363d4b48c3"

    Private _List As List(Of DokumentCheckout)

    Public ReadOnly Property Count As Integer
        Get
            Return _List.Count
        End Get
    End Property

    ''' <summary>
    ''' Not marked Default, unlike the Angebotserfassungsbogen lists, so callers must name Item;
    ''' indexes are zero-based.
    ''' </summary>
    Public ReadOnly Property Item(pintIndex As Integer) As DokumentCheckout
        Get
            Return _List.Item(pintIndex)
        End Get
    End Property

    Public Sub New()
        _List = New List(Of DokumentCheckout)
    End Sub

    Public Sub Add(pItem As DokumentCheckout) Implements IListInterop(Of DokumentCheckout).Add
        _List.Add(pItem)
    End Sub
    Public Sub Clear() Implements IListInterop(Of DokumentCheckout).Clear
        _List.Clear()
    End Sub
    ''' <summary>
    ''' DokumentCheckout does not override Equals, so only the same instance is found; the first
    ''' match is removed, and False is returned if there is none.
    ''' </summary>
    Public Function Remove(pItem As DokumentCheckout) As Boolean Implements IListInterop(Of DokumentCheckout).Remove
        Return _List.Remove(pItem)
    End Function
    Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of DokumentCheckout).RemoveAt
        _List.RemoveAt(pintIndex)
    End Sub

End Class
End Namespace
