' Position kinds coded by a letter's character code, so a stored letter converts straight to the
' enum. POSITION_LEER uses 0 for no letter.
Namespace Common.VB.Data.Entities
    Public Enum EnumPosArt
        POSITION_LEER = 0
        ''' <summary>
        ''' Asc gives the character code, so POSITION_ARTIKEL is 65 and POSITION_ZUSCHLAG ("Z") is
        ''' 90.
        ''' </summary>
        POSITION_ARTIKEL = Asc("A")
        POSITION_BAUSTEIN = Asc("B")
        POSITION_DATUM = Asc("D")
        POSITION_GEWERK = Asc("G")
        POSITION_HAUPTPOSITION = Asc("H")
        POSITION_INFO = Asc("I")
        POSITION_KURZTEXT = Asc("K")
        POSITION_LEISTUNG = Asc("L")
        POSITION_MANUELL = Asc("M")
        POSITION_NACHTRAG = Asc("N")
        POSITION_LOS = Asc("O")
        POSITION_PLATZ = Asc("P")
        POSITION_SUMME = Asc("S")
        POSITION_TITEL = Asc("T")
        POSITION_UMBRUCH = Asc("U")
        POSITION_ZUSCHLAG = Asc("Z")
    End Enum
End Namespace
