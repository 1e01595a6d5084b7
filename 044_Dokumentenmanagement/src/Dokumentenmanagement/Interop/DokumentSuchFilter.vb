' Carries document search criteria from a COM caller as flat properties. Each criterion is a value
' property plus a Boolean of the same name ending in Suchen. The class holds no logic, so a value
' and its flag are set independently. A new filter has every flag False, strings Nothing, FirmenNr
' 0 and dates at Date's default. Dates here are plain Date, without the #12/30/1899# "no date"
' mapping that Dokument uses.
Option Strict On
Option Explicit On
Option Infer On

Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
''' <summary>
''' ComClass supplies fixed class, interface and event GUIDs so COM clients see a stable
''' registration; changing them breaks clients bound to the old IDs.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<Microsoft.VisualBasic.ComClass("62febd14-866a-4f5f-85be-d18701d61d4f", "a9ce3ea7-35ad-41f4-ac4a-1665dcdea1db", "2e0cd325-36ae-484f-9908-7f9a61843f6b")>
Public Class DokumentSuchFilter
	Implements IDokumentSuchFilter

	''' <summary>
	''' Value/flag pair: AdresseKey holds the value and AdresseKeySuchen is a separate switch.
	''' Assigning one never changes the other, and the same holds for every pair below.
	''' </summary>
	Public Property AdresseKey As String _
		Implements IDokumentSuchFilter.AdresseKey

	Public Property AdresseKeySuchen As Boolean _
		Implements IDokumentSuchFilter.AdresseKeySuchen

	Public Property AdressgruppeCodexID As String _
		Implements IDokumentSuchFilter.AdressgruppeCodexID

	Public Property AdressgruppeCodexIDSuchen As Boolean _
		Implements IDokumentSuchFilter.AdressgruppeCodexIDSuchen

	Public Property AuftragKey As String _
		Implements IDokumentSuchFilter.AuftragKey

	Public Property AuftragKeySuchen As Boolean _
		Implements IDokumentSuchFilter.AuftragKeySuchen

	Public Property BearbStatus As String _
		Implements IDokumentSuchFilter.BearbStatus

	Public Property BearbStatusSuchen As Boolean _
		Implements IDokumentSuchFilter.BearbStatusSuchen

	Public Property Bezeichnung As String _
		Implements IDokumentSuchFilter.Bezeichnung

	Public Property BezeichnungSuchen As Boolean _
		Implements IDokumentSuchFilter.BezeichnungSuchen

	''' <summary>
	''' zB. "ECM" oder "SORDMGR", um Quelle und damit auch Struktur und Berechtigungen zuzuweisen
	''' </summary>
	Public Property DatenQuelle As String _
		Implements IDokumentSuchFilter.DatenQuelle

	Public Property DatenQuelleSuchen As Boolean _
		Implements IDokumentSuchFilter.DatenQuelleSuchen

	''' <summary>
	''' GUID (= eindeutige ID) des Dokuments
	''' </summary>
	Public Property DokumentGUID As String _
		Implements IDokumentSuchFilter.DokumentGUID

	Public Property DokumentGUIDSuchen As Boolean _
		Implements IDokumentSuchFilter.DokumentGUIDSuchen

	''' <summary>
	''' Bis and Von each have their own flag, so a caller can set only an upper or only a lower
	''' bound. An unset bound holds 01/01/0001 00:00, not #12/30/1899#.
	''' </summary>
	Public Property ErstelltAmBis As Date _
		Implements IDokumentSuchFilter.ErstelltAmBis

	Public Property ErstelltAmBisSuchen As Boolean _
		Implements IDokumentSuchFilter.ErstelltAmBisSuchen

	Public Property ErstelltAmVon As Date _
		Implements IDokumentSuchFilter.ErstelltAmVon

	Public Property ErstelltAmVonSuchen As Boolean _
		Implements IDokumentSuchFilter.ErstelltAmVonSuchen

	Public Property ErstelltDurch As String _
		Implements IDokumentSuchFilter.ErstelltDurch

	Public Property ErstelltDurchSuchen As Boolean _
		Implements IDokumentSuchFilter.ErstelltDurchSuchen

	Public Property FileExtensions As String _
		Implements IDokumentSuchFilter.FileExtensions

	Public Property FileExtensionsSuchen As Boolean _
		Implements IDokumentSuchFilter.FileExtensionsSuchen

	''' <summary>
	''' Dateiname OHNE Pfad
	''' </summary>
	Public Property Filename As String _
		Implements IDokumentSuchFilter.Filename

	''' <summary>
	''' Complements Filename, which holds the name without a path; each has its own flag, so both
	''' can be enabled together.
	''' </summary>
	Public Property FilenameMitPfad As String _
		Implements IDokumentSuchFilter.FilenameMitPfad

	Public Property FilenameMitPfadSuchen As Boolean _
		Implements IDokumentSuchFilter.FilenameMitPfadSuchen

	Public Property FilenameSuchen As Boolean _
		Implements IDokumentSuchFilter.FilenameSuchen

	''' <summary>
	''' An Integer has no empty state, so an untouched filter reports 0 here, the same as an
	''' explicit 0; only FirmenNrSuchen differs between the two cases.
	''' </summary>
	Public Property FirmenNr As Integer _
		Implements IDokumentSuchFilter.FirmenNr

	Public Property FirmenNrSuchen As Boolean _
		Implements IDokumentSuchFilter.FirmenNrSuchen

	''' <summary>
	''' False here is both the default and a settable value; only InDBGespeichertSuchen tells the
	''' two situations apart.
	''' </summary>
	Public Property InDBGespeichert As Boolean _
		Implements IDokumentSuchFilter.InDBGespeichert

	Public Property InDBGespeichertSuchen As Boolean _
		Implements IDokumentSuchFilter.InDBGespeichertSuchen

	Public Property KategorieCodexID As String _
		Implements IDokumentSuchFilter.KategorieCodexID

	Public Property KategorieCodexIDSuchen As Boolean _
		Implements IDokumentSuchFilter.KategorieCodexIDSuchen

	Public Property OrdnerDatumBis As Date _
		Implements IDokumentSuchFilter.OrdnerDatumBis

	Public Property OrdnerDatumBisSuchen As Boolean _
		Implements IDokumentSuchFilter.OrdnerDatumBisSuchen

	Public Property OrdnerDatumVon As Date _
		Implements IDokumentSuchFilter.OrdnerDatumVon

	Public Property OrdnerDatumVonSuchen As Boolean _
		Implements IDokumentSuchFilter.OrdnerDatumVonSuchen

	Public Property Schlagworte As String _
		Implements IDokumentSuchFilter.Schlagworte

	Public Property SchlagworteSuchen As Boolean _
		Implements IDokumentSuchFilter.SchlagworteSuchen

	''' <summary>
	''' Suchbegriff für die "Suche ohne Kategorie-Filter"
	''' </summary>
	Public Property Suchbegriff As String _
		Implements IDokumentSuchFilter.Suchbegriff

	''' <summary>
	''' Suche/Suchbegriff im Inhalt (vorhandene Text-Suche im Provider erst zB. bei/mit MS Search vorhanden)
	''' </summary>
	Public Property SuchbegriffInVolltextSuchen As Boolean _
		Implements IDokumentSuchFilter.SuchbegriffInVolltextSuchen

	''' <summary>
	''' This flag and SuchbegriffInVolltextSuchen both refer to the single Suchbegriff property, and
	''' both can be True at once.
	''' </summary>
	Public Property SuchbegriffSuchen As Boolean _
		Implements IDokumentSuchFilter.SuchbegriffSuchen

	Public Property VerzeichnisGUID As String _
		Implements IDokumentSuchFilter.VerzeichnisGUID

	Public Property VerzeichnisGUIDSuchen As Boolean _
		Implements IDokumentSuchFilter.VerzeichnisGUIDSuchen

	''' <summary>
	''' Suche/Suchbegriff im Inhalt (vorhandene Text-Suche im Provider erst zB. bei/mit MS Search vorhanden)
	''' </summary>
	Public Property VolltextSuchen As Boolean _
		Implements IDokumentSuchFilter.VolltextSuchen

	''' <summary>
	''' Value paired with VolltextSuchen above; it is separate from Suchbegriff and its two flags.
	''' </summary>
	Public Property Volltext As String _
		Implements IDokumentSuchFilter.Volltext

End Class
End Namespace
