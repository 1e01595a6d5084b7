' Wraps a generic list of interop ArtikelMenge objects in a class that COM clients can create and
' fill, since a generic List cannot be exposed through COM. Callers add items with Add and read
' them back through Count and Item, which is how WellaLiaInterop.GetArtikelPreis receives its
' input quantities.
Imports Common.VB.Interfaces
Imports WellaLia.Interop.Classes
Imports System.Runtime.InteropServices

Namespace WellaLia.Interop.Lists
    ''' <summary>
    ''' ComClass publishes the class to COM under these three GUIDs, so registered clients depend on
    ''' them staying unchanged.
    ''' </summary>
    <ComClass(ArtikelMengeList.ClassId, ArtikelMengeList.InterfaceId, ArtikelMengeList.EventsId)> _
    Public Class ArtikelMengeList
        Implements IListInterop(Of ArtikelMenge)

        Public Const ClassId As String = "4ae967c3-1403-417d-bb55-c83e94fe6168"
        Public Const EventsId As String = "761888ee-9813-4eff-9bf7-aca3c69e6b82"

#Disable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.

        Public Const InterfaceId As String = "9f5f1687-55a3-4cea-8fba-40a683280904"


#Enable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.
        Private _List As List(Of ArtikelMenge)

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' Index is zero-based, and an index outside 0 to Count - 1 makes the underlying List throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public ReadOnly Property Item(pintIndex As Integer) As ArtikelMenge
            Get
                Return _List.Item(pintIndex)
            End Get
        End Property

        Public Sub New()
            _List = New List(Of ArtikelMenge)
        End Sub

        Public Sub Add(pItem As ArtikelMenge) Implements IListInterop(Of ArtikelMenge).Add
            _List.Add(pItem)
        End Sub

        Public Sub Clear() Implements IListInterop(Of ArtikelMenge).Clear
            _List.Clear()
        End Sub

        ''' <summary>
        ''' Removes only the first matching entry and returns False when none matches, leaving the
        ''' list untouched.
        ''' </summary>
        Public Function Remove(pItem As ArtikelMenge) As Boolean Implements IListInterop(Of ArtikelMenge).Remove
            Return _List.Remove(pItem)
        End Function

        Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of ArtikelMenge).RemoveAt
            _List.RemoveAt(pintIndex)
        End Sub

    End Class

End Namespace
