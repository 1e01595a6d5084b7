' Exposes an Angebotserfassungsbogen to COM as a plain data holder with a description string and a
' number, both implementing the API interface.
Imports Dokumentenmanagement.API
Imports System.Runtime.InteropServices

Namespace Dokumentenmanagement.Interop
<ComClass(Angebotserfassungsbogen.ClassId, Angebotserfassungsbogen.InterfaceId, Angebotserfassungsbogen.EventsId)>
Public Class Angebotserfassungsbogen
    Implements API.IAngebotserfassungsbogen

    ''' <summary>
    ''' COM clients find the class and its interfaces by these three identifiers, so they must stay
    ''' fixed once registered.
    ''' </summary>
    Public Const ClassId As String = "528f523a-6fc0-4ddd-b029-03df6aac7592"
    Public Const EventsId As String = "a0e5ae44-9ea0-4363-b1e4-d68ccd7e6d60"
    Public Const InterfaceId As String = "e2387021-ffc7-4746-ae48-9275a4c0ad99"

    Public Property Bezeichnung As String Implements API.IAngebotserfassungsbogen.Bezeichnung

    Public Property Nummer As Integer Implements API.IAngebotserfassungsbogen.Nummer

End Class
End Namespace
