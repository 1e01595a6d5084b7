' Position kinds, each valued by one letter's character code; only POSITION_LEER uses 0 instead.
Namespace Common.VB.Data.Entities
Public Enum EnumPosArt
	POSITION_LEER = 0
	''' <summary>
	''' Asc yields the letter's code, so POSITION_ARTIKEL equals 65.
	''' </summary>
	POSITION_ARTIKEL = Asc("A"c)
	POSITION_BAUSTEIN = Asc("B"c)
	POSITION_DATUM = Asc("D"c)
	POSITION_GEWERK = Asc("G"c)
	POSITION_HAUPTPOSITION = Asc("H"c)
	POSITION_INFO = Asc("I"c)
	POSITION_KURZTEXT = Asc("K"c)
	POSITION_LEISTUNG = Asc("L"c)
	POSITION_MANUELL = Asc("M"c)
	POSITION_NACHTRAG = Asc("N"c)
	POSITION_LOS = Asc("O"c)
	POSITION_PLATZ = Asc("P"c)
	POSITION_SUMME = Asc("S"c)
	POSITION_TITEL = Asc("T"c)
	POSITION_UMBRUCH = Asc("U"c)
	POSITION_ZUSCHLAG = Asc("Z"c)
End Enum
End Namespace
