Namespace Classes
''' <summary>
''' Mögliche Enum-Werte der Datev-Export Formate
''' </summary>
Public Enum EnumDATEVVersion
    ''' <summary>
    ''' Each value equals its year, so CInt(DATEV_2018) gives 2018.
    ''' </summary>
    DATEV_2015 = 2015
    DATEV_2018 = 2018
End Enum
End Namespace
