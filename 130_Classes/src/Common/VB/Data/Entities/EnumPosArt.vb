' Position kinds are stored as character codes, mostly the name's initial, for example 65 'A' for
' ARTIKEL; LEER is 0.
Namespace Common.VB.Data.Entities
Public Enum EnumPosArt As Integer 'ASCII Werte
    POSITION_LEER = 0
    POSITION_ARTIKEL = 65
    POSITION_BAUSTEIN = 66
    POSITION_DATUM = 68
    POSITION_GEWERK = 71
    POSITION_HAUPTPOSITION = 72
    POSITION_INFO = 73
    POSITION_KURZTEXT = 75
    POSITION_LEISTUNG = 76
    POSITION_MANUELL = 77
    POSITION_NACHTRAG = 78
    ''' <summary>
    ''' 79 is 'O', while 'L' (76) belongs to LEISTUNG.
    ''' </summary>
    POSITION_LOS = 79
    POSITION_PLATZ = 80
    POSITION_SUMME = 83
    POSITION_TITEL = 84
    POSITION_UMBRUCH = 85
    POSITION_ZUSCHLAG = 90
End Enum
End Namespace
