' Lists address groups; without explicit values, Manuell is 0 and Sonstige 5.
Namespace Common.VB.Data.Entities
Public Enum EnumAdressgruppe
	Manuell
	Kunde
	Lieferant
	Architekt
	Interessent
	Sonstige
End Enum
End Namespace
