Namespace Common.VB.Data.Entities
''' <summary>
''' Enum for Adress
''' </summary>
Public Enum EnumAdressgruppe
    ''' <summary>
    ''' Manuell is 0, the default value of an unset Adressgruppe.
    ''' </summary>
    Manuell = 0
    Kunde = 1
    Lieferant = 2
    Architekt = 3
    Interessent = 4
    Sonstige = 5
End Enum
End Namespace
