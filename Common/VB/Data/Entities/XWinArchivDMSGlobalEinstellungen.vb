Namespace Common.VB.Data.Entities
''' <summary>
''' Globale Einstellungen des WinArchivDMS (Einstellungs-DB "XWinArchivDMSGlobal"); gelesen und geschrieben von
''' XWinArchivDMSGlobalEinstellungenRepository.
''' </summary>
Public Class XWinArchivDMSGlobalEinstellungen
	Inherits EinstellungenBase

	Public Property DokuInDBSpeichern As Boolean
	Public Property BilderInDBSpeichern As Boolean
	Public Property GeraeteAnzeigen As Boolean
	Public Property VorlagenAnzeigen As Boolean
	Public Property KategorieBearbeitungAnzeigen As Boolean
	Public Property DokumenteLoeschenErlauben As Boolean
	Public Property OrdnerBearbeitungErlauben As Boolean
	Public Property OCRTextErkennung As Boolean
	Public Property OCRToolAutoStart As Boolean
	Public Property CodexPdfAnzeige As Boolean
	Public Property CodexBildAnzeige As Boolean
	Public Property MailsAlsPDFAnzeigen As Boolean
	Public Property CodexAppProAlleMitarbeiterAuswaehlen As Boolean
	Public Property DokumentenAnsichtZuKategorienSpeichern As Boolean
	Public Property DokumentHinzufuegeAktion As String = ""
	Public Property MerklistenSchliessAktion As String = ""
	Public Property PdfRendering As String = ""
	Public Property HtmlRendering As String = ""
	Public Property DefaultDokumentenAnsicht As String = ""
	Public Property DokumentenAnsichten As New Dictionary(Of String, String)

End Class
End Namespace
