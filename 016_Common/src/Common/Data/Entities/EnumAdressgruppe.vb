Namespace Common.Data.Entities
''' <summary>
''' Manuell is 0, so it is the value of an unassigned variable of this type.
''' </summary>
Public Enum EnumAdressgruppe
  ''' <summary>
  ''' Manuell
  ''' </summary>
  Manuell = 0
  ''' <summary>
  ''' Kunde
  ''' </summary>
  Kunde = 1
  ''' <summary>
  ''' Lieferant
  ''' </summary>
  Lieferant = 2
  ''' <summary>
  ''' Architekt
  ''' </summary>
  Architekt = 3
  ''' <summary>
  ''' Interessent
  ''' </summary>
  Interessent = 4
  ''' <summary>
  ''' Sonstige
  ''' </summary>
  Sonstige = 5

End Enum
End Namespace
