' Holds one requested order line for COM clients: Artikelnummer, Auftragsmenge and Mengeneinheit,
' with the strings starting empty and the quantity at 0.
Namespace WellaLia.Interop.Classes
''' <summary>
''' COM-visible form of WellaLia.Classes.ArtikelMenge (one requested order line).
''' </summary>
<ComClass(ArtikelMenge.ClassId, ArtikelMenge.InterfaceId, ArtikelMenge.EventsId)>
Public Class ArtikelMenge

    Public Const ClassId As String = "2b8e4f6a-9c1d-4a3e-b7f5-6e0d2c8a1b93"
    Public Const InterfaceId As String = "e4a6c8b0-2d9f-4f1e-a3c7-8b5d0e2f4a16"
    Public Const EventsId As String = "5d7f9a1c-4e6b-4d2a-8f03-9c1e3b5d7f28"

    Public Property Artikelnummer As String = ""
    ''' <summary>
    ''' A Double, so a fractional quantity such as 2.5 passes through unchanged.
    ''' </summary>
    Public Property Auftragsmenge As Double = 0
    Public Property Mengeneinheit As String = ""

End Class
End Namespace
