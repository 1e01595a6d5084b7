' Carries who checked a document out, from which computer and program, and when. The check-out
' time is stored once as a nullable Date and exposed twice: as a nullable value through the API
' interface, and as a plain Date on the class itself.
Imports Dokumentenmanagement.API
Imports System.Runtime.InteropServices

Namespace Dokumentenmanagement.Interop
<ComClass(DokumentCheckout.ClassId, DokumentCheckout.InterfaceId, DokumentCheckout.EventsId)>
Public Class DokumentCheckout
    Implements API.IDokumentCheckout

    Public Const ClassId As String = "5b4baadc-1a98-4b1a-9453-7d52770564e5"
    Public Const EventsId As String = "2c3c1d4f-ab8b-4179-b882-881340df50fe"
    Public Const InterfaceId As String = "6f7c951d-6627-43f1-909f-ca041fc86bf4"

    Private _AusgechecktAm As Date?

    ''' <summary>
    ''' Nothing reads as the sentinel date, and writing that sentinel stores Nothing, so a round
    ''' trip keeps "not checked out" intact while every other date passes through unchanged.
    ''' </summary>
    Public Property AusgechecktAm As Date
        Get
            Return If(_AusgechecktAm, #12/30/1899#)
        End Get
        Set(value As Date)
            Me._AusgechecktAm = If(value <> #12/30/1899#, value, CType(Nothing, Date?))
        End Set
    End Property

    Private Property IDokumentCheckout_AusgechecktAm As Date? Implements API.IDokumentCheckout.AusgechecktAm
        Get
            Return _AusgechecktAm
        End Get
        Set(value As Date?)
            _AusgechecktAm = value
        End Set
    End Property

    Public Property AusgechecktDurch As String Implements API.IDokumentCheckout.AusgechecktDurch

    Public Property Computer As String Implements API.IDokumentCheckout.Computer

    Public Property DokumentGUID As String Implements API.IDokumentCheckout.DokumentGUID

    Public Property Programm As String Implements API.IDokumentCheckout.Programm

End Class
End Namespace
