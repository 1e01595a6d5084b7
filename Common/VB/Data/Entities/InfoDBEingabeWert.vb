Namespace Common.VB.Data.Entities
''' <summary>
''' One value entered in an InfoDB field (table EingabeWerte of InfoDB) for a record (Bereich, Nr), with the field's
''' configuration (Konfig, joined by KonfigurationGUID). Read and written by InfoDBEingabeWertRepository.
''' </summary>
Public Class InfoDBEingabeWert
	Property RecordNr As Integer
	Property KonfigurationGUID As String = ""
	Property Bereich As String = ""
	Property Nr As String = ""
	Property Wert As String = ""
	Property GeändertWer As String = ""
	Property GeändertWann As Date?
	Property Konfig As New InfoDBKonfig
End Class
End Namespace
