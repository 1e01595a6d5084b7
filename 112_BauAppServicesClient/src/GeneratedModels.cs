namespace BauAppServices.Client
{
	#pragma warning disable // Disable all warnings
	
	/// <summary>
	/// Dies ist die Metho zum Anlegen und Bearbeiten von Lohnarten
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class Nachka_Lohnarten 
	{
	
		/// <summary>
		/// Int in der Datenbank. Ist der Primärschlüssel, wird automatisch inkrementiert (optional vergeben), einmalig bei Neuanlage 0, wird nach dem eintragen überschrieben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int RecordNr { get; set; }
	
		/// <summary>
		/// Nummer, die hier bei der Lohnart eingetragen wird, hat auch Auswirkungen in der BrzMitarbeiterApp
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("nummer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Nummer { get; set; }
	
		/// <summary>
		/// Bezeichnung, die hier bei der Lohnart eingetragen wird, hat auch Auswirkungen in der BrzMitarbeiterApp
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bezeichnung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Bezeichnung { get; set; }
	
		/// <summary>
		/// Faktor für die Lohnart, veraltet, nicht mehr nutzen, wird immer aus 1 gesetzt.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("faktor", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public double? Faktor { get; set; }
	
		/// <summary>
		/// Festbetrag für Festbetraglohnarten. In der BrzMitarbeiterApp des Servers werden Festbetraglohnarten am Ende der Verarbeitung (Fertig dann) automatisch hinzugefügt.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("festbetrag", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public double? Festbetrag { get; set; }
	
		/// <summary>
		/// Bool. Legt eine Lohnart als für den Export geeignet fest und Fehlermeldungen werden gezeigt wenn der Export falsch wird
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("exportLohn", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? ExportLohn { get; set; }
	
		/// <summary>
		/// Bool. Legt eine Lohnart (Zulagenlohnart/Sonderzahlungslohnart) als eine ohne Stundenberechnung fest.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("stundenNichtRechnen", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? StundenNichtRechnen { get; set; }
	
		/// <summary>
		/// Int. Mit diesem Feld wird bestimmt zu welchem Ausgabeschrtt die Lohnart verrechnet wird:<br />
		///- 0: Zeitberechnung<br />
		///- 1: Berechnung der Urlaubszeit<br />
		///- 2: Berechnung der Krankenstandszeiten<br />
		///- 3: Berechnung der Resturlaubszeit<br />
		///- 4: Berechnung der unter Aknz laufenden Zeit<br />
		///- 5: Berechnung der täglichen Mindeststunden<br />
		///- 6: Berechnung der wöchentlichen Mindeststunden<br />
		///- 7: Berechnung der monatlichen Mindeststunden<br />
		///- 8: Berechnung der jährlichen Mindeststunden<br />
		///- 9: Berechnung Zuschreiben Taggeld von Dienstreise<br />
		///- 10: Zuschreiben Stunden aus MultiDienstreise
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("lohnartTyp", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? LohnartTyp { get; set; }
	
		/// <summary>
		/// Int. Mit diesem Feld wird die Reihenfolge der Lohnarten beim Mitarbeiterspesenblatt und in der Flutte WOPasseCtlMitarbeitLohnartEingabe" angegeben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("reihenfolge", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? Reihenfolge { get; set; }
	
		/// <summary>
		/// Bool. Wenn true wird die Lohnart jedem Mitarbeiter der alle Stammdaten besitzt standardmäßig hinzugefügt. Achtung, wird auch auf das Lohnkonto verbucht, at aber keine Buchung das eine Stunde innerhalb seines Arbeitstages hat, dann wird nichts verbucht.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("isDefault", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? IsDefault { get; set; }
	
		/// <summary>
		/// String. 2-stelligen Code für den Export an Brz Partnersoftware, muss vergeben werden wenn ExportLohn true ist.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("brzSymbol", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? BrzSymbol { get; set; }
	
		/// <summary>
		/// String. 3-stellige Nummer für den Export an Brz Partnersoftware, muss vergeben werden wenn ExportLohn true ist.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("brzLohnart", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? BrzLohnart { get; set; }
	
		/// <summary>
		/// Bool. Setzt die Lohnart auf Symbol bezahlt für den Export an Brz Partnersoftware, wenn false werden die in der Lohnart verwendeten Stunden in den Export gezogen. Nur nutzen wenn ExportLohn true ist.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("brzSymbolBezahlt", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? BrzSymbolBezahlt { get; set; }
	
		/// <summary>
		/// Bool. Setzt die Lohnart auf Symbol bezahlt mit Stunden für den Export an Brz Partnersoftware, wenn false werden die in der Lohnart verwendeten Stunden in den Export gezogen. Nur nutzen wenn ExportLohn true ist.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("brzSymbolMitStunden", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? BrzSymbolMitStunden { get; set; }
	
		/// <summary>
		/// String. Die hier geschriebenen Text erscheint in der BZAPP.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("beschreibungZeitApp", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? BeschreibungZeitApp { get; set; }
	
		/// <summary>
		/// String. Der Ausfallschlüssel der Lohnart für den LODAS Export.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("datevAusfallschluessel", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? DatevAusfallschluessel { get; set; }
	
		/// <summary>
		/// String. Die Schnittstellenlohnart der Lohnart für den LODAS Export.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("datevLohnart", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? DatevLohnart { get; set; }
	
	}
	
	/// <summary>
	/// Dies ist die Methode zum Anlegen eines neuen Zeitwertes in der Downloadliste
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class Nachka_ZeitwertDownload 
	{
	
		/// <summary>
		/// Int in der Datenbank. Ist der Primärschlüssel, wird automatisch inkrementiert (optional vergeben), einmalig bei Neuanlage 0, wird nach dem eintragen überschrieben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int RecordNr { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab das Stundenpaket vorselektiert werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("import", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Import { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab die Projektnummer übergeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("prjNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PrjNr { get; set; }
	
		/// <summary>
		/// Bool. Legt fest ob das Projekt einer Reparatur zugeordnet ist oder nicht.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("reparatur", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Reparatur { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Mitarbeiter angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("mitarbeiterNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? MitarbeiterNr { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab die Lohnart angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("lohnartNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? LohnartNr { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Beginn angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("beginn", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? Beginn { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab das Ende angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("ende", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? Ende { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, die Tätigkeit angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("tätigkeit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Tätigkeit { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab die Bemerkung angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bemerkung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Bemerkung { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, die Quelle angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("quelle", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Quelle { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Hinweis_Fehler angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("hinweis_Fehler", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Hinweis_Fehler { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Hinweis_Warnung angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("hinweis_Warnung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Hinweis_Warnung { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Hinweis_Zeit angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("hinweis_Zeit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Hinweis_Zeit { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab der Hinweis_Info angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("hinweis_Info", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Hinweis_Info { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, Datum der Prüfung angegeben werden <br /> Achtung: Das Gerät, was den Eintrag erstellt trägt sich selbst als geprüft ein.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("geprüftAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? GeprüftAm { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, die Person/Gerät, die geprüft hat<br /> Achtung: Das Gerät, was den Eintrag erstellt trägt sich selbst als geprüft ein.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("geprüftVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? GeprüftVon { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab das Datum des Downloads angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("downloadAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? DownloadAm { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab die Person des Downloads angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("downloadVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? DownloadVon { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab das Datum des Imports angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("importiertAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? ImportiertAm { get; set; }
	
		/// <summary>
		/// Optionales Feld, hier kann, falls gewünscht, vorab die Person des Imports angegeben werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("importiertVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? ImportiertVon { get; set; }
	
		/// <summary>
		/// Ist die ID_Zeitwert für den Datenexport und eine eindeutige Kennung in der Flutte
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("iD_Zeitwert", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? ID_Zeitwert { get; set; }
	
		/// <summary>
		/// Wird automatisch in der Flutte erstellt.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("posSchluessel", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PosSchluessel { get; set; }
	
		/// <summary>
		/// ERstelldatum des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? ErstelltAm { get; set; }
	
		/// <summary>
		/// Ersteller des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? ErstelltVon { get; set; }
	
	}
	
	/// <summary>
	/// Dies ist die Methode zum Anlegen einer Tagesarbeitsnotiz
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class Plan_Arbeitsnotiz 
	{
	
		/// <summary>
		/// Int in der Datenbank. Ist der Primärschlüssel, wird automatisch inkrementiert (optional vergeben), einmalig bei Neuanlage 0, wird nach dem eintragen überschrieben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int RecordNr { get; set; }
	
		/// <summary>
		/// String. Projektnummer für Feld und Werkstattprojekt
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("prjNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PrjNr { get; set; }
	
		/// <summary>
		/// Bool. Provekt ist entweder ein Reparatur-Projekt oder nicht
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("reparatur", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool Reparatur { get; set; }
	
		/// <summary>
		/// Datum der Tagesarbeitsnotiz
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("notizTag", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset NotizTag { get; set; }
	
		/// <summary>
		/// String und die Notiz selbst.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("notizText", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? NotizText { get; set; }
	
		/// <summary>
		/// Erstelldatum des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? ErstelltAm { get; set; }
	
		/// <summary>
		/// Ersteller des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltDurch", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? ErstelltDurch { get; set; }
	
		/// <summary>
		/// Änderungsdatum des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("geaendertAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? GeaendertAm { get; set; }
	
		/// <summary>
		/// Änderer des Eintrags
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("geaendertDurch", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? GeaendertDurch { get; set; }
	
	}
	
	/// <summary>
	/// Dies ist die Methode zum Anlegen eines neuen Projektes in der Planungsapp/Aufklärung
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class Plan_Projektdaten 
	{
	
		/// <summary>
		/// Int in der Datenbank. Ist der Primärschlüssel, wird automatisch inkrementiert (optional vergeben), einmalig bei Neuanlage 0, wird nach dem eintragen überschrieben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int RecordNr { get; set; }
	
		/// <summary>
		/// Alternative ID, zusätzliche Eindeutige Zuordnung des Datensatzes.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("guid", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Guid { get; set; }
	
		/// <summary>
		/// String der Projektnummer
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("prjNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PrjNr { get; set; }
	
		/// <summary>
		/// DateTimeOffset. Hiermit können sämtliche geplanten Standardprojekte ausgelesen werden, wird für die Zuordnung des Zeitwerts aus der UstuApp im ManagerOffice benötigt.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("datum", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? Datum { get; set; }
	
		/// <summary>
		/// long-Wert des hochgeladenen Standardprojektes-Files, wird im System bei der Erstellung von Standardprojekten vergeben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("fM_Index", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public long? FM_Index { get; set; }
	
		/// <summary>
		/// String. Aktuell wird die Nummer nicht mehr verwendet, ist für die Erstellung von laufenden Projekten jedoch ein Pflichtfeld.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("nummer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Nummer { get; set; }
	
		/// <summary>
		/// Int der Dauer des Projekts in Tagen.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("dauer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? Dauer { get; set; }
	
		/// <summary>
		/// Bool. Projekt kann bauleitungsfrei gestempelt werden oder nicht.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bl", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Bl { get; set; }
	
		/// <summary>
		/// Bool. Projekt by default teileistungsfähig oder nicht.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("tl", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Tl { get; set; }
	
		/// <summary>
		/// Bool. Projekt geht vor mittags oder nicht. Erscheint dann automatisch im Vormittag.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("vm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Vm { get; set; }
	
		/// <summary>
		/// Bool. Projekt geht Nachmittag oder nicht. Erscheint dann automatisch im Nachmittag
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("nm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Nm { get; set; }
	
		/// <summary>
		/// String. ist der Typ des Projekts, MODULES für ein normales Projekt, FRAGMENTS für ein laufendes Projekt.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("typ", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Typ { get; set; }
	
		/// <summary>
		/// String. Nur eines Leistungsverzeichnis als Std-Projekt muss zugeordnet werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bzpguid", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Bzpguid { get; set; }
	
		/// <summary>
		/// String. Name des Projektes im Managerbuero, erscheint in der UstuApp.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bezeichnung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Bezeichnung { get; set; }
	
		/// <summary>
		/// Bool. Ist das Projekt ein Reparaturprojekt oder nicht.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("reparatur", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool? Reparatur { get; set; }
	
		/// <summary>
		/// DateTimeOffset. Das letztes Bearbeitungsdatum des Plan Projektes.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("planerEdit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? PlanerEdit { get; set; }
	
		/// <summary>
		/// long. Hier wird bei Fragmenten die RecordNr des Std-Projektes gespeichert, unter welchem das Fragment angelegt ist.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("stdPrjIndex", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public long? StdPrjIndex { get; set; }
	
	}
	
	/// <summary>
	/// Dies ist die Klasse des Rückgabewertes, aller POST-Operationen
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class PostResult 
	{
	
		/// <summary>
		/// Status, ob Daten korrekt oder nicht aktzeptiert wurden
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("success", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public bool Success { get; set; }

		/// <summary>
		/// Status-Nachricht beim Anlegen von Zeitwerten
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("message", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Message { get; set; }
	
		/// <summary>
		/// Daten, die mit der POST-Operation zurück geliefert werden.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("data", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Data { get; set; }
	
	}
	
	/// <summary>
	/// Dies ist die Methode zum Einlesen und Aktualisieren der Projekt-Positionen
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public partial class Projek_Position2 
	{
	
		/// <summary>
		/// Int in der Datenbank. Ist der Primärschlüssel, wird automatisch inkrementiert (optional vergeben), einmalig bei Neuanlage 0, wird nach dem eintragen überschrieben.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int RecordNr { get; set; }
	
		/// <summary>
		/// Datum der letzten Bearbeitung
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bearbeitetAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? BearbeitetAm { get; set; }
	
		/// <summary>
		/// Datum der Erstellung
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public System.DateTimeOffset? ErstelltAm { get; set; }
	
		/// <summary>
		/// Bearbeiter
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bearbeitetVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? BearbeitetVon { get; set; }
	
		/// <summary>
		/// Ersteller
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("erstelltVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? ErstelltVon { get; set; }
	
		/// <summary>
		/// Projektnummer
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("prjNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PrjNr { get; set; }
	
		/// <summary>
		/// Variante
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("variante", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? Variante { get; set; }
	
		/// <summary>
		/// Schlüssel Feld, welches definiert, ob die Position zu: einem Aufwand, einem Bauteil, einem Leistungsverzeichnis oder einer OE gehört<br /> AUFW, BAUT, LV oder OE
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("schluessel", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Schluessel { get; set; }
	
		/// <summary>
		/// Lfd Feld, welches die Nummerierung der Positionen angibt
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("lfdNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? LfdNr { get; set; }
	
		/// <summary>
		/// Positionsart<br /> 0 = DIVERS, ZULAGE<br /> 1 = MATERIAL, MONTAGE, ZUSATZ (Option), ZUSATZ (Alternativ)<br /> 2 = LOHN<br /> 3 = MASCHINE<br /> 4 = LV-ZUSATZ, LV (Bemerkung), LV (Rubrik), LVGA (Vordersatz), ZWSCHRB, EP (Endpreis positionsweise), EP (Endpreis mengenweise), AUFMAß (Bauvorhaben)<br /> 5 = Überschrift (Pos.-Nr.), Überschrift (ohne Nr), (Unterschrift[links], Unterschrift[mitte], int Unterschrift[rechts]
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("posArt", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PosArt { get; set; }
	
		/// <summary>
		/// Unterart der Position
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("unterArt", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? UnterArt { get; set; }

		/// <summary>
		/// Positionsnummer
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("posNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? PosNr { get; set; }
	
		/// <summary>
		/// Schlüsselnummer
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("nr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Nr { get; set; }
	
		/// <summary>
		/// Bezeichnung
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("bezeichnung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Bezeichnung { get; set; }
	
		/// <summary>
		/// Geplante Menge
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("sollMenge", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public double? SollMenge { get; set; }
	
		/// <summary>
		/// ISt Menge
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("istMenge", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public double? IstMenge { get; set; }
	
		/// <summary>
		/// Mengen-Einheit
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("mengeneinheit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
		public string? Mengeneinheit { get; set; }
	
	}

}

#pragma warning restore  // Enable all warnings
