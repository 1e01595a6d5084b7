' Plain data holder without logic or change notification. Every text property starts as "", the
' numeric ones at 0 and the Boolean flags at False, so a new row holds no Nothing strings.
Namespace Common.VB.Data.Entities
''' <summary>
''' Eine Zeile der Tabelle Tat_Tätigkeiten (Journal/Notizen einer Adresse, eines Projekts oder einer Reparatur);
''' gelesen und geschrieben von TatTätigkeitenRepository.
''' </summary>
Public Class Tätigkeiten
	Public Property RecordNr As Integer
	Public Property KundenNr As String = ""
	Public Property KundenArt As String = ""
	Public Property KundenAdr As String = ""
	''' <summary>
	''' Date and time of day are two separate nullable properties. Either can be Nothing on its own,
	''' so a reader has to check each one.
	''' </summary>
	Public Property Datum As Date?
	Public Property Uhrzeit As Date?
	Public Property Titel As String = ""
	Public Property Tätigkeit As String = ""
	Public Property ReparaturNr As String = ""
	Public Property ReparaturSuchwort As String = ""
	Public Property ProjektNr As String = ""
	Public Property ProjektSuchwort As String = ""
	Public Property BaustellenNr As Integer
	Public Property BaustellenSuchwort As String = ""
	Public Property BaustellenAdr As String = ""
	Public Property AnsprechNr As Integer
	Public Property AnsprechName As String = ""
	Public Property AnsprechAbteilung As String = ""
	Public Property Mitarbeiter As String = ""
	Public Property LfdNr As Integer
	Public Property DateiName As String = ""
	Public Property RecordNrVorUmstellung As Integer
	Public Property DateiNameAlt As String = ""
	Public Property Direktdruck As Boolean
	Public Property DokuQuelle As String = ""
	Public Property KeinZeitstempel As Boolean
End Class
End Namespace
