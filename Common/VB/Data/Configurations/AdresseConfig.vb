Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Configurations
    ''' <summary>
    ''' Settings of the address number ranges that AdresseRepository reads, taken from konfig.ini
    ''' (KonfigIni): [Adressverwaltung] NaechsteNummer and, per company, [FreieKundenNrSucheAb].
    ''' </summary>
    Public Class AdresseConfig

        ''' <summary>konfig.ini [Adressverwaltung] NaechsteNummer: a range is held by the record whose Name1 is the prefix.</summary>
        Public ReadOnly Property FesterNummernkreis As Boolean
            Get
                Return New KonfigIni(0).Adressverwaltung_NaechsteNummer
            End Get
        End Property

        ''' <summary>First free number to search from for an address group of a company ("" when none is set).</summary>
        Default Public ReadOnly Property Item(penuAdressgruppe As EnumAdressgruppe, pintFirmenNr As Integer) As String
            Get
                Dim objKonfigIni As New KonfigIni(pintFirmenNr)
                Select Case penuAdressgruppe
                    Case EnumAdressgruppe.Kunde : Return objKonfigIni.FreieKundenNrSucheAb_KundenNr
                    Case EnumAdressgruppe.Lieferant : Return objKonfigIni.FreieKundenNrSucheAb_LieferantNr
                    Case EnumAdressgruppe.Interessent : Return objKonfigIni.FreieKundenNrSucheAb_InteressentNr
                    Case EnumAdressgruppe.Architekt : Return objKonfigIni.FreieKundenNrSucheAb_ArchitektNr
                    Case EnumAdressgruppe.Sonstige : Return objKonfigIni.FreieKundenNrSucheAb_SonstigeNr
                End Select
                Return ""
            End Get
        End Property

    End Class
End Namespace
