' Carries ArtikelNr, Kurztext, Mengeneinheit and Warengruppe to COM clients as strings that start
' empty, so a property nobody set reads as "" rather than Nothing.
Namespace WellaLia.Interop.Classes
''' <summary>
''' COM-visible form of WellaLia.Classes.Artikel.
''' </summary>
<ComClass(Artikel.ClassId, Artikel.InterfaceId, Artikel.EventsId)>
Public Class Artikel

    ''' <summary>
    ''' ComClass binds the class, its default interface and its events interface to these three
    ''' GUIDs.
    ''' </summary>
    Public Const ClassId As String = "6f1c2a4e-3b7d-4c8e-9a15-2d0e7b6c4f31"
    Public Const InterfaceId As String = "a3d5e8f1-6c2b-4e9a-8d47-1b9f0c3e5a62"
    Public Const EventsId As String = "c7e9b2d4-1f3a-4b6c-9e58-3a2d1f0b7c84"

    Public Property ArtikelNr As String = ""
    Public Property Kurztext As String = ""
    Public Property Mengeneinheit As String = ""
    Public Property Warengruppe As String = ""

End Class
End Namespace
