' Wraps a generic list of interop ArtikelPreis objects in a class that COM clients can read, since
' a generic List cannot be exposed through COM. WellaLiaInterop.GetArtikelPreis fills a new
' instance with Add and returns it, and the caller walks it with Count and Item.
Imports Common.VB.Interfaces
Imports WellaLia.Interop.Classes
Imports System.Runtime.InteropServices

Namespace WellaLia.Interop.Lists
    ''' <summary>
    ''' ComClass publishes the class to COM under these three GUIDs, so registered clients depend on
    ''' them staying unchanged.
    ''' </summary>
    <ComClass(ArtikelPreisList.ClassId, ArtikelPreisList.InterfaceId, ArtikelPreisList.EventsId)> _
    Public Class ArtikelPreisList
        Implements IListInterop(Of ArtikelPreis)

        Public Const ClassId As String = "60eac961-c114-4e87-abb8-edc9e06cd182"
        Public Const EventsId As String = "70edc424-8bcc-4dc1-815a-e3f121382a7a"

#Disable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.

        Public Const InterfaceId As String = "95beb771-71f0-41ea-b549-4521e800b021"


#Enable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.
        Private _List As List(Of ArtikelPreis)

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' Index is zero-based, and an index outside 0 to Count - 1 makes the underlying List throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public ReadOnly Property Item(pintIndex As Integer) As ArtikelPreis
            Get
                Return _List.Item(pintIndex)
            End Get
        End Property

        Public Sub New()
            _List = New List(Of ArtikelPreis)
        End Sub

        Public Sub Add(pItem As ArtikelPreis) Implements IListInterop(Of ArtikelPreis).Add
            _List.Add(pItem)
        End Sub

        Public Sub Clear() Implements IListInterop(Of ArtikelPreis).Clear
            _List.Clear()
        End Sub

        ''' <summary>
        ''' Removes only the first matching entry and returns False when none matches.
        ''' </summary>
        Public Function Remove(pItem As ArtikelPreis) As Boolean Implements IListInterop(Of ArtikelPreis).Remove
            Return _List.Remove(pItem)
        End Function

        Public Sub RemoveAt(pintIndex As Integer) Implements IListInterop(Of ArtikelPreis).RemoveAt
            _List.RemoveAt(pintIndex)
        End Sub

    End Class

End Namespace
