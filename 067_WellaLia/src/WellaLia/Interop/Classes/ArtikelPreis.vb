' Holds one price line for COM clients: ArtikelNr, AuftragsMenge and Mengeneinheit plus the net
' prices NettoEK and GesamtNettoEK, with strings starting empty and numbers at 0.
Namespace WellaLia.Interop.Classes
''' <summary>
''' COM-visible form of WellaLia.Classes.ArtikelPreis (one price line).
''' </summary>
<ComClass(ArtikelPreis.ClassId, ArtikelPreis.InterfaceId, ArtikelPreis.EventsId)>
Public Class ArtikelPreis

    Public Const ClassId As String = "8a0c2e4f-6b8d-4e1a-9c35-7f9b1d3e5a47"
    Public Const InterfaceId As String = "1e3a5c7e-9f2b-4c4d-a6e8-0b2d4f6a8c59"
    Public Const EventsId As String = "f6b8d0a2-3c5e-4a7f-b9d1-4e6a8c0e2b71"

    Public Property ArtikelNr As String = ""
    Public Property AuftragsMenge As Double = 0
    ''' <summary>
    ''' Stored as given and never computed here, so it equals NettoEK times AuftragsMenge (e.g. 2.5
    ''' × 4 = 10) only if the filling code sets it that way.
    ''' </summary>
    Public Property GesamtNettoEK As Double = 0
    Public Property Mengeneinheit As String = ""
    Public Property NettoEK As Double = 0

End Class
End Namespace
