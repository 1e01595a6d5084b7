' Wraps an offer-form line item as a COM-visible class whose auto-properties back the API position
' interface, so COM and .NET callers share the same values.
Imports Dokumentenmanagement.API
Imports System.Runtime.InteropServices

Namespace Dokumentenmanagement.Interop
''' <summary>
''' Line item for COM clients; GUIDs stay fixed once registered. No property is validated: strings
''' start as Nothing, integers as 0.
''' </summary>
<ComClass(AngebotserfassungsbogenPosition.ClassId, AngebotserfassungsbogenPosition.InterfaceId, AngebotserfassungsbogenPosition.EventsId)>
Public Class AngebotserfassungsbogenPosition
    Implements API.IAngebotserfassungsbogenPosition

    ''' <summary>
    ''' ComClass reads these as class, interface and events identifiers in that order, not the
    ''' declaration order here.
    ''' </summary>
    Public Const ClassId As String = "64209b3e-0c6c-4ee7-88e2-5e083f56710f"
    Public Const EventsId As String = "6b21429c-f558-4cae-9cad-ec74d3279838"
    Public Const InterfaceId As String = "4c7ea11d-747e-4aff-be55-1e3ba25283b3"

    ''' <summary>
    ''' Each Implements clause maps a property onto its interface member, sharing one backing field.
    ''' </summary>
    Public Property LeistNr As String Implements API.IAngebotserfassungsbogenPosition.LeistNr

    Public Property Mengeneinheit As String Implements API.IAngebotserfassungsbogenPosition.Mengeneinheit

    Public Property Nummer As Integer Implements API.IAngebotserfassungsbogenPosition.Nummer

    Public Property Zeile As Integer Implements API.IAngebotserfassungsbogenPosition.Zeile

    Public Property Bezeichnung As String Implements API.IAngebotserfassungsbogenPosition.Bezeichnung

End Class
End Namespace
