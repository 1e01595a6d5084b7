''' <summary>
''' Implicit values SQL 0, Jet 1, Undefined 2; an unset variable reads as SQL.
''' </summary>
Public Enum eDatabaseType
    SQL
    Jet
    Undefined
End Enum
