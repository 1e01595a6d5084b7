' Builds relative folder paths, joined with backslashes, under which documents are filed: one
' folder per address group with a customer number subfolder, order folders for repair or project
' below an address, and an employee folder per employee number.
Namespace Common.VB.Classes
Public Class DokuPathHelper

    Public Shared Function GetAdresseDokuFolderName(ByVal penuAdressgruppe As Common.VB.Data.Entities.EnumAdressgruppe) As String
      Select Case penuAdressgruppe
        Case Common.VB.Data.Entities.EnumAdressgruppe.Architekt : Return "Architekten"
        Case Common.VB.Data.Entities.EnumAdressgruppe.Interessent : Return "Interessenten"
        Case Common.VB.Data.Entities.EnumAdressgruppe.Kunde : Return "Kunden"
        Case Common.VB.Data.Entities.EnumAdressgruppe.Lieferant : Return "Lieferanten"
        Case Common.VB.Data.Entities.EnumAdressgruppe.Sonstige : Return "Sonstige"
        ' Manuell is not listed, so it falls into this branch along with any unlisted value.
        Case Else : Return "Manuell"
      End Select

    End Function

    Public Shared Function GetAdresseDokuPathSubDir(ByVal pstrKundenNr As String, ByVal penuAdressgruppe As Common.VB.Data.Entities.EnumAdressgruppe) As String
      Dim strPathSubDis = GetAdresseDokuFolderName(penuAdressgruppe)
      ' Manual addresses get no customer subfolder, so "Manuell" stays alone while customers give
      ' "Kunden\K100".
      If (penuAdressgruppe <> Common.VB.Data.Entities.EnumAdressgruppe.Manuell) Then
        strPathSubDis += ("\" & pstrKundenNr)
      End If
      Return strPathSubDis

    End Function

    Public Shared Function GetAuftragDokuFolderName(ByVal pbolIstReparatur As Boolean) As String
      Return If(pbolIstReparatur, "Reparatur", "Projekt")
    End Function

    Public Shared Function GetAuftragDokuPathSubDir(ByVal pstrProjektNr As String, ByVal pbolIstReparatur As Boolean, ByVal pstrKundenNr As String, ByVal penuAdressgruppe As Common.VB.Data.Entities.EnumAdressgruppe) As String
      ' Nests the order below its address path, for example "Kunden\K100\Reparatur\P5" for a
      ' repair order of a customer.
      Return GetAdresseDokuPathSubDir(pstrKundenNr, penuAdressgruppe) & "\" & GetAuftragDokuFolderName(pbolIstReparatur) & "\" & pstrProjektNr
    End Function

    Public Shared Function GetMitarbDokuFolderName() As String
      Return "Mitarbeiter"
    End Function

    Public Shared Function GetMitarbDokuPathSubDir(ByVal pstrMitarbNr As String) As String
      Return GetMitarbDokuFolderName() & "\" & pstrMitarbNr
    End Function
End Class
End Namespace
