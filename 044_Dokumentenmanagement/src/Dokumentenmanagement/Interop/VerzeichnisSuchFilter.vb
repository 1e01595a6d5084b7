' Carries folder search criteria to COM callers. Each criterion pairs a value property with a
' Boolean of the same name plus "Suchen", and the class itself holds no logic that reads either of
' them.
Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces

Namespace Dokumentenmanagement.Interop

<ComClass(VerzeichnisSuchFilter.ClassId,
VerzeichnisSuchFilter.InterfaceId,
VerzeichnisSuchFilter.EventsId)>
Public Class VerzeichnisSuchFilter
    Implements API.IVerzeichnisSuchFilter

    ''' <summary>
    ''' As on the folder class, these IDs must stay fixed for registered COM clients.
    ''' </summary>
    Public Const ClassId As String = "b002b744-94b1-4d63-b6de-903d72c7e5ad"
    Public Const InterfaceId As String = "55ecda5f-8479-4e81-b82d-b239369b515c"
    Public Const EventsId As String = "2b1a3f91-e764-4ea2-809a-9af9cb1be531"

    ''' <summary>
    ''' A new filter has every Suchen flag set to False, since Boolean defaults to False, and the
    ''' values start as Nothing or 0.
    ''' </summary>
    Property AdresseKey As String Implements API.IVerzeichnisSuchFilter.AdresseKey

    Property AdresseKeySuchen As Boolean Implements API.IVerzeichnisSuchFilter.AdresseKeySuchen

    Property AuftragKey As String Implements API.IVerzeichnisSuchFilter.AuftragKey

    Property AuftragKeySuchen As Boolean Implements API.IVerzeichnisSuchFilter.AuftragKeySuchen

    Property ElternVerzeichnisGUID As String Implements API.IVerzeichnisSuchFilter.ElternVerzeichnisGUID

    Property ElternVerzeichnisGUIDSuchen As Boolean Implements API.IVerzeichnisSuchFilter.ElternVerzeichnisGUIDSuchen

    ''' <summary>
    ''' The IstOrdner and ElternVerzeichnisIstOrdner pairs have no counterpart on Verzeichnis, and
    ''' Verzeichnis has OrdnerPfad, which this filter lacks.
    ''' </summary>
    Property ElternVerzeichnisIstOrdner As Boolean Implements API.IVerzeichnisSuchFilter.ElternVerzeichnisIstOrdner

    Property ElternVerzeichnisIstOrdnerSuchen As Boolean Implements API.IVerzeichnisSuchFilter.ElternVerzeichnisIstOrdnerSuchen

    ''' <summary>
    ''' FirmenNr 0 is both the default and a possible value, so FirmenNrSuchen is what tells them
    ''' apart.
    ''' </summary>
    Property FirmenNr As Integer Implements API.IVerzeichnisSuchFilter.FirmenNr

    Property FirmenNrSuchen As Boolean Implements API.IVerzeichnisSuchFilter.FirmenNrSuchen

    ''' <summary>
    ''' A Boolean value cannot mean "not set", so IstOrdner = False on its own is ambiguous. Only
    ''' IstOrdnerSuchen records whether the criterion was given.
    ''' </summary>
    Property IstOrdner As Boolean Implements API.IVerzeichnisSuchFilter.IstOrdner

    Property IstOrdnerSuchen As Boolean Implements API.IVerzeichnisSuchFilter.IstOrdnerSuchen

    Property KategorieCodexID As String Implements API.IVerzeichnisSuchFilter.KategorieCodexID

    Property KategorieCodexIDSuchen As Boolean Implements API.IVerzeichnisSuchFilter.KategorieCodexIDSuchen

    Property OrdnerBezeichnung As String Implements API.IVerzeichnisSuchFilter.OrdnerBezeichnung

    Property OrdnerBezeichnungSuchen As Boolean Implements API.IVerzeichnisSuchFilter.OrdnerBezeichnungSuchen

    Property VerzeichnisGUID As String Implements API.IVerzeichnisSuchFilter.VerzeichnisGUID

    Property VerzeichnisGUIDSuchen As Boolean Implements API.IVerzeichnisSuchFilter.VerzeichnisGUIDSuchen
End Class
End Namespace
