Imports System.Runtime.InteropServices
Imports Common.VB.Interfaces

Namespace Dokumentenmanagement.Interop

''' <summary>
''' ComClass makes the VB compiler expose the public members to COM through a class interface and an
''' events interface under the IDs below.
''' </summary>
<ComClass(Verzeichnis.ClassId,
Verzeichnis.InterfaceId,
Verzeichnis.EventsId)>
Public Class Verzeichnis
    Implements API.IVerzeichnis

    ''' <summary>
    ''' These IDs are what COM clients register against (ComClass above), and changing any of
    ''' them breaks existing callers.
    ''' </summary>
    Public Const ClassId As String = "19d65c6d-027c-4671-be1d-afc982c3c636"
    Public Const InterfaceId As String = "da7ceecd-37a6-4072-a101-ce0c9952eed4"
    Public Const EventsId As String = "5f77cefd-7100-429d-b41e-5f1fea7cc0ec"

    Property AdresseKey As String Implements API.IVerzeichnis.AdresseKey

    Property AuftragKey As String Implements API.IVerzeichnis.AuftragKey

    ''' <summary>
    ''' Both GUID properties are plain strings, and nothing here checks their format.
    ''' </summary>
    Property ElternVerzeichnisGUID As String Implements API.IVerzeichnis.ElternVerzeichnisGUID

    Property FirmenNr As Integer Implements API.IVerzeichnis.FirmenNr

    Property KategorieCodexID As String Implements API.IVerzeichnis.KategorieCodexID

    Property OrdnerBezeichnung As String Implements API.IVerzeichnis.OrdnerBezeichnung

    Property OrdnerPfad As String Implements API.IVerzeichnis.OrdnerPfad

    Property VerzeichnisGUID As String Implements API.IVerzeichnis.VerzeichnisGUID
End Class
End Namespace
