Namespace Common.VB.Data.Entities
''' <summary>
''' Values are not consecutive; casting a number that is not listed yields an unnamed value rather
''' than an error.
''' </summary>
Public Enum EnumPosArt
	POSITION_LEER = 0 'keine
	POSITION_ARTIKEL = 65 'Artikel
	POSITION_BAUSTEIN = 66 'Baustein
	POSITION_DATUM = 68 'Datum
	POSITION_GEWERK = 71 'Gewerk
	POSITION_HAUPTPOSITION = 72 'Hauptposition
	POSITION_INFO = 73 'Info
	POSITION_KURZTEXT = 75 'Kurztext
	POSITION_LEISTUNG = 76 'Leistung
	POSITION_MANUELL = 77 'Manuell
	POSITION_NACHTRAG = 78 'Nachtrag
	POSITION_LOS = 79 'Los
	POSITION_PLATZ = 80 'Platz
	POSITION_SUMME = 83 'Summe
	POSITION_TITEL = 84 'Titel
	POSITION_UMBRUCH = 85 'Umbruch
	POSITION_ZUSCHLAG = 90 'Zuschlag
End Enum
End Namespace
