Option Strict On
Option Explicit On
Option Infer On

Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
''' <summary>
''' Daten-Klasse (vergleichbar DTO) für die Übergabe von Werten vom 32-Bit-Dienst
''' zum Server, auf dem die Haupt-Anwendung läuft
''' (ist 32-bit-/COM-kompatibel, deshalb VB6-Style</summary>
<System.Runtime.InteropServices.ComVisible(True)>
<Microsoft.VisualBasic.ComClass("04846a1c-45dc-4b2d-9ff3-18dcea6d1754", "9e6f25a1-c9a9-46d6-a5aa-d3d105435fe0", "575204a8-d943-40b4-9f8a-144bd924598a")>
Public Class Dokument
	Implements IDokument

	''' <summary>
	''' Both public views of each date share these nullable fields, so the COM Date and the
	''' IDokument Date? always agree.
	''' </summary>
	Private _ErstelltAm As Date?
	Private _OrdnerDatum As Date?

	Public Property AdresseKey As String _
		Implements IDokument.AdresseKey

	Public Property AuftragKey As String _
		Implements IDokument.AuftragKey

	Public Property BearbStatus As String _
		Implements IDokument.BearbStatus

	Public Property Bezeichnung As String _
		Implements IDokument.Bezeichnung

	''' <summary>
	''' zB. "ECM" oder "SORDMGR", um Quelle und damit auch Struktur und Berechtigungen zuzuweisen
	''' </summary>
	Public Property DatenQuelle As String _
		Implements IDokument.DatenQuelle

	''' <summary>
	''' GUID (= eindeutige ID) des Dokuments
	''' </summary>
	Public Property DokumentGUID As String _
		Implements IDokument.DokumentGUID

	''' <summary>
	''' COM-kompatibel ohne Nullable: #12/30/1899# steht für "kein Datum"
	''' </summary>
	Public Property ErstelltAm As Date
		Get
			' COM callers cannot receive Nothing, so "no date" goes out as #12/30/1899#, the zero
			' of a COM Date.
			Return If(_ErstelltAm, #12/30/1899#)
		End Get
		Set(value As Date)
			' Only exactly #12/30/1899# clears the date; #12/30/1899 08:00# is kept as a real
			' value.
			Me._ErstelltAm = If(value <> #12/30/1899#, value, New Date?)
		End Set
	End Property

	''' <summary>
	''' Private, so COM sees only the Date form; IDokument callers get and set Nothing with no
	''' sentinel.
	''' </summary>
	Private Property IDokument_ErstelltAm As Date? Implements IDokument.ErstelltAm
		Get
			Return _ErstelltAm
		End Get
		Set(value As Date?)
			_ErstelltAm = value
		End Set
	End Property

	Public Property ErstelltDurch As String _
		Implements IDokument.ErstelltDurch

	Public Property Filename As String _
		Implements IDokument.Filename

	Public Property FirmenNr As Integer _
		Implements IDokument.FirmenNr

	Public Property KategorieCodexID As String _
		Implements IDokument.KategorieCodexID

	''' <summary>
	''' COM-kompatibel ohne Nullable: #12/30/1899# steht für "kein Datum"
	''' </summary>
	Public Property OrdnerDatum As Date
		Get
			Return If(_OrdnerDatum, #12/30/1899#)
		End Get
		Set(value As Date)
			' Same rule as ErstelltAm: only exactly #12/30/1899# means "kein Datum".
			Me._OrdnerDatum = If(value <> #12/30/1899#, value, New Date?)
		End Set
	End Property

	Private Property IDokument_OrdnerDatum As Date? Implements IDokument.OrdnerDatum
		Get
			Return _OrdnerDatum
		End Get
		Set(value As Date?)
			_OrdnerDatum = value
		End Set
	End Property

	Public Property OrdnerPfad As String _
		Implements IDokument.OrdnerPfad

	Public Property Schlagworte As String _
		Implements IDokument.Schlagworte

	''' <summary>
	''' GUID des Verzeichnisses, in dem das Dokument liegt
	''' </summary>
	Public Property VerzeichnisGUID As String _
		Implements IDokument.VerzeichnisGUID

	Public Property Volltext As String _
		Implements IDokument.Volltext

End Class
End Namespace
