/*
 * Holds one record of typed values behind properties that report changes through
 * OnPropertyChanged, inherited from PropertyChangedBase. The constructor sets every backing field
 * to an empty string, false, zero or null, and no setter stores null into a string field, so
 * string getters never return null. Each string setter turns null into an empty string and, except
 * for NotizenAdresse and NotizenPerson, cuts the text to its MaxLen constant with Strings.Left
 * before comparing it with the stored value. Most setters store and notify only when the value
 * differs, passing the matching PropertyName constant. The DatumEintritt and DatumAustritt setters
 * also notify IstEingestellt, which has no field and is computed from those two dates against
 * today.
 */
using Common.VB.Classes;
using Microsoft.VisualBasic;
using System;


namespace Common.VB.Data.Entities
{
    /// <summary>
	/// Stellt eine Entität für eine Tabelle oder Sicht im SQL Server dar.
	/// </summary>
	public class Mitarbeiter : PropertyChangedBase
    {


        /// <summary>
        /// Maximale Länge = 25;
		/// </summary>
		public const int AdressAnredeMaxLen = 25;
        /// <summary>
        /// The PropertyName constants hold the exact property names and are the strings each setter
        /// passes to OnPropertyChanged; if a property is renamed and its constant is not,
        /// notifications go out under the old name.
        /// </summary>
        public const string AdressAnredePropertyName = "AdressAnrede";
        public const string AktivInPlanBZPPropertyName = "AktivInPlanBZP";
        public const string AktivInZeitAppPropertyName = "AktivInZeitApp";
        /// <summary>
        /// AngelegtWann and the other DateTime? properties have a name constant but no MaxLen,
        /// because only string values are cut to a length.
        /// </summary>
        public const string AngelegtWannPropertyName = "AngelegtWann";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int AngelegtWerMaxLen = 50;
        public const string AngelegtWerPropertyName = "AngelegtWer";
        /// <summary>
        /// Numeric and bool properties such as AnzahlKinder get only a name constant; their setters
        /// compare directly and check no ranges, so a negative count is stored as given.
        /// </summary>
        public const string AnzahlKinderPropertyName = "AnzahlKinder";
        /// <summary>
        /// Maximale Länge = 36;
		/// </summary>
		public const int ArbeitszeitGruppenGuidMaxLen = 36;
        public const string ArbeitszeitGruppenGuidPropertyName = "ArbeitszeitGruppenGuid";
        public const string ArbeitszeitWochePropertyName = "ArbeitszeitWoche";
        public const string AuslastungPlanerPropertyName = "AuslastungPlaner";
        /// <summary>
        /// Maximale Länge = 15;
		/// </summary>
		public const int BankleitzahlMaxLen = 15;
        public const string BankleitzahlPropertyName = "Bankleitzahl";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int BankNameMaxLen = 50;
        public const string BankNamePropertyName = "BankName";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int BerufErlerntMaxLen = 100;
        public const string BerufErlerntPropertyName = "BerufErlernt";
        /// <summary>
        /// Maximale Länge = 11;
		/// </summary>
		public const int BICMaxLen = 11;
        public const string BICPropertyName = "BIC";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int BildArchivDMSGUIDMaxLen = 40;
        public const string BildArchivDMSGUIDPropertyName = "BildArchivDMSGUID";
        /// <summary>
        /// Maximale Länge = 255;
		/// </summary>
		public const int BildPfadMaxLen = 255;
        public const string BildPfadPropertyName = "BildPfad";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int BriefAnsprechMaxLen = 50;
        public const string BriefAnsprechPropertyName = "BriefAnsprech";
        /// <summary>
        /// Maximale Länge = 6;
		/// </summary>
		public const int BRZBetriebMaxLen = 6;
        public const string BRZBetriebPropertyName = "BRZBetrieb";
        /// <summary>
        /// Maximale Länge = 12;
		/// </summary>
		public const int CardIDMaxLen = 12;
        public const string CardIDPropertyName = "CardID";
        public const string DatumAustrittPropertyName = "DatumAustritt";
        public const string DatumEintrittPropertyName = "DatumEintritt";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int eMail1MaxLen = 100;
        public const string eMail1PropertyName = "eMail1";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int eMail2MaxLen = 100;
        public const string eMail2PropertyName = "eMail2";
        public const string ExportLohnPropertyName = "ExportLohn";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int FamilienstandMaxLen = 50;
        public const string FamilienstandPropertyName = "Familienstand";
        public const string FirmenNrPropertyName = "FirmenNr";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int FuehrerscheinMaxLen = 100;
        public const string FuehrerscheinPropertyName = "Fuehrerschein";
        public const string GeaendertWannPropertyName = "GeaendertWann";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int GeaendertWerMaxLen = 50;
        public const string GeaendertWerPropertyName = "GeaendertWer";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int GeburtsortMaxLen = 100;
        public const string GeburtsortPropertyName = "Geburtsort";
        public const string GeburtstagPropertyName = "Geburtstag";
        /// <summary>
        /// Maximale Länge = 34;
		/// </summary>
		public const int IBANMaxLen = 34;
        public const string IBANPropertyName = "IBAN";
        /// <summary>
        /// No field or setter stands behind this name; the DatumEintritt and DatumAustritt setters
        /// raise it so that listeners re-read the computed IstEingestellt getter.
        /// </summary>
        public const string IstEingestelltPropertyName = "IstEingestellt";
        public const string KirchensteuerPropertyName = "Kirchensteuer";
        /// <summary>
        /// Maximale Länge = 15;
		/// </summary>
		public const int KontonummerMaxLen = 15;
        public const string KontonummerPropertyName = "Kontonummer";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int KrankenkasseMaxLen = 100;
        public const string KrankenkassePropertyName = "Krankenkasse";
        public const string KrankTagePropertyName = "KrankTage";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int LeistNrMaxLen = 20;
        public const string LeistNrPropertyName = "LeistNr";
        /// <summary>
        /// Maximale Länge = 4;
		/// </summary>
		public const int LohnartZeitAppAbweichendMaxLen = 4;
        public const string LohnartZeitAppAbweichendPropertyName = "LohnartZeitAppAbweichend";
        /// <summary>
        /// Maximale Länge = 36;
		/// </summary>
		public const int MitarbeiterGUIDMaxLen = 36;
        public const string MitarbeiterGUIDPropertyName = "MitarbeiterGUID";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int Mobil1MaxLen = 20;
        public const string Mobil1PropertyName = "Mobil1";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int Mobil2MaxLen = 20;
        public const string Mobil2PropertyName = "Mobil2";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int Name1MaxLen = 40;
        public const string Name1PropertyName = "Name1";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int Name2MaxLen = 40;
        public const string Name2PropertyName = "Name2";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int Name3MaxLen = 40;
        public const string Name3PropertyName = "Name3";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int Name4MaxLen = 40;
        public const string Name4PropertyName = "Name4";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int NationalitaetMaxLen = 50;
        public const string NationalitaetPropertyName = "Nationalitaet";
        /// <summary>
        /// Maximale Länge = 3;
		/// </summary>
		public const int NKZMaxLen = 3;
        public const string NKZPropertyName = "NKZ";
        /// <summary>
        /// NotizenAdresse and NotizenPerson have no MaxLen constant, and their setters accept text
        /// of any length.
        /// </summary>
        public const string NotizenAdressePropertyName = "NotizenAdresse";
        public const string NotizenPersonPropertyName = "NotizenPerson";
        /// <summary>
        /// Maximale Länge = 4;
		/// </summary>
		public const int NummerMaxLen = 4;
        public const string NummerPropertyName = "Nummer";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int OrtMaxLen = 40;
        public const string OrtPropertyName = "Ort";
        /// <summary>
        /// Maximale Länge = 10;
		/// </summary>
		public const int PersonalnummerMaxLen = 10;
        public const string PersonalnummerPropertyName = "Personalnummer";
        /// <summary>
        /// Maximale Länge = 5;
		/// </summary>
		public const int PLZ1MaxLen = 5;
        public const string PLZ1PropertyName = "PLZ1";
        /// <summary>
        /// Maximale Länge = 5;
		/// </summary>
		public const int PLZ2MaxLen = 5;
        public const string PLZ2PropertyName = "PLZ2";
        /// <summary>
        /// Maximale Länge = 10;
		/// </summary>
		public const int PostfachMaxLen = 10;
        public const string PostfachPropertyName = "Postfach";
        public const string RecordNrPropertyName = "RecordNr";
        /// <summary>
        /// Maximale Länge = 50;
		/// </summary>
		public const int RentenVersNrMaxLen = 50;
        public const string RentenVersNrPropertyName = "RentenVersNr";
        /// <summary>
        /// Maximale Länge = 5;
		/// </summary>
		public const int SBSFirmenNrMaxLen = 5;
        public const string SBSFirmenNrPropertyName = "SBSFirmenNr";
        /// <summary>
        /// Maximale Länge = 4;
		/// </summary>
		public const int ScanndyIDMaxLen = 4;
        public const string ScanndyIDPropertyName = "ScanndyID";
        public const string StatusPropertyName = "Status";
        /// <summary>
        /// Maximale Länge = 100;
		/// </summary>
		public const int SteuerIdentNrMaxLen = 100;
        public const string SteuerIdentNrPropertyName = "SteuerIdentNr";
        /// <summary>
        /// Maximale Länge = 10;
		/// </summary>
		public const int SteuerklasseMaxLen = 10;
        public const string SteuerklassePropertyName = "Steuerklasse";
        /// <summary>
        /// Maximale Länge = 40;
		/// </summary>
		public const int StrasseMaxLen = 40;
        public const string StrassePropertyName = "Strasse";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int TelefaxMaxLen = 20;
        public const string TelefaxPropertyName = "Telefax";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int Telefon1MaxLen = 20;
        public const string Telefon1PropertyName = "Telefon1";
        /// <summary>
        /// Maximale Länge = 20;
		/// </summary>
		public const int Telefon2MaxLen = 20;
        public const string Telefon2PropertyName = "Telefon2";
        /// <summary>
        /// Maximale Länge = 4;
		/// </summary>
		public const int TomTomIDMaxLen = 4;
        public const string TomTomIDPropertyName = "TomTomID";
        public const string UrlaubGenommenPropertyName = "UrlaubGenommen";
        public const string UrlaubGesamtPropertyName = "UrlaubGesamt";
        public const string UrlaubRestVorjahrPropertyName = "UrlaubRestVorjahr";
        /// <summary>
        /// Maximale Länge = 150;
		/// </summary>
		public const int VWLMaxLen = 150;
        public const string VWLPropertyName = "VWL";

        /// <summary>
        /// String fields start as "" in the constructor, and every setter applies ?? "" before
        /// storing, so none of them is ever null.
        /// </summary>
        private string _AdressAnrede;
		private bool _AktivInPlanBZP;
		private bool _AktivInZeitApp;
		/// <summary>
		/// The DateTime? fields use null for no value; the other value-type fields have no such
		/// state and start at 0 or false.
		/// </summary>
		private DateTime? _AngelegtWann;
		private string _AngelegtWer;
		private int _AnzahlKinder;
		private string _ArbeitszeitGruppenGuid;
		private double _ArbeitszeitWoche;
		private int _AuslastungPlaner;
		private string _Bankleitzahl;
		private string _BankName;
		private string _BerufErlernt;
		private string _BIC;
		private string _BildArchivDMSGUID;
		private string _BildPfad;
		private string _BriefAnsprech;
		private string _BRZBetrieb;
		private string _CardID;
		private DateTime? _DatumAustritt;
		private DateTime? _DatumEintritt;
		private string _eMail1;
		private string _eMail2;
		private bool _ExportLohn;
		private string _Familienstand;
		private int _FirmenNr;
		private string _Fuehrerschein;
		private DateTime? _GeaendertWann;
		private string _GeaendertWer;
		private string _Geburtsort;
		private DateTime? _Geburtstag;
		private string _IBAN;
		private bool _Kirchensteuer;
		private string _Kontonummer;
		private string _Krankenkasse;
		private double _KrankTage;
		private string _LeistNr;
		private string _LohnartZeitAppAbweichend;
		private string _MitarbeiterGUID;
		private string _Mobil1;
		private string _Mobil2;
		private string _Name1;
		private string _Name2;
		private string _Name3;
		private string _Name4;
		private string _Nationalitaet;
		private string _NKZ;
		private string _NotizenAdresse;
		private string _NotizenPerson;
		private string _Nummer;
		private string _Ort;
		private string _Personalnummer;
		private string _PLZ1;
		private string _PLZ2;
		private string _Postfach;
		private int _RecordNr;
		private string _RentenVersNr;
		private string _SBSFirmenNr;
		private string _ScanndyID;
		/// <summary>
		/// _Status is a byte, so only 0 through 255 can ever be held or assigned here.
		/// </summary>
		private byte _Status;
		private string _SteuerIdentNr;
		private string _Steuerklasse;
		private string _Strasse;
		private string _Telefax;
		private string _Telefon1;
		private string _Telefon2;
		private string _TomTomID;
		private double _UrlaubGenommen;
		private double _UrlaubGesamt;
		private double _UrlaubRestVorjahr;
		private string _VWL;

         

        /// <summary>
        /// Initialisiert eine neue Instanz von Mitarbeiter.
		/// </summary>
		public Mitarbeiter()
        {
            // The constructor assigns fields, not properties, so creating an instance raises no
            // notifications and applies no truncation. None of these fields depends on another, so
            // their order has no effect.
            _AdressAnrede = "";
            _AktivInPlanBZP = false;
            _AktivInZeitApp = false;
            _AngelegtWann = null;
            _AngelegtWer = "";
            _AnzahlKinder = 0;
            _ArbeitszeitGruppenGuid = "";
            _ArbeitszeitWoche = 0;
            _AuslastungPlaner = 0;
            _Bankleitzahl = "";
            _BankName = "";
            _BerufErlernt = "";
            _BIC = "";
            _BildArchivDMSGUID = "";
            _BildPfad = "";
            _BriefAnsprech = "";
            _BRZBetrieb = "";
            _CardID = "";
            _DatumAustritt = null;
            _DatumEintritt = null;
            _eMail1 = "";
            _eMail2 = "";
            _ExportLohn = false;
            _Familienstand = "";
            _FirmenNr = 0;
            _Fuehrerschein = "";
            _GeaendertWann = null;
            _GeaendertWer = "";
            _Geburtsort = "";
            _Geburtstag = null;
            _IBAN = "";
            _Kirchensteuer = false;
            _Kontonummer = "";
            _Krankenkasse = "";
            _KrankTage = 0;
            _LeistNr = "";
            _LohnartZeitAppAbweichend = "";
            _MitarbeiterGUID = "";
            _Mobil1 = "";
            _Mobil2 = "";
            _Name1 = "";
            _Name2 = "";
            _Name3 = "";
            _Name4 = "";
            _Nationalitaet = "";
            _NKZ = "";
            _NotizenAdresse = "";
            _NotizenPerson = "";
            _Nummer = "";
            _Ort = "";
            _Personalnummer = "";
            _PLZ1 = "";
            _PLZ2 = "";
            _Postfach = "";
            _RecordNr = 0;
            _RentenVersNr = "";
            _SBSFirmenNr = "";
            _ScanndyID = "";
            _Status = 0;
            _SteuerIdentNr = "";
            _Steuerklasse = "";
            _Strasse = "";
            _Telefax = "";
            _Telefon1 = "";
            _Telefon2 = "";
            _TomTomID = "";
            _UrlaubGenommen = 0;
            _UrlaubGesamt = 0;
            _UrlaubRestVorjahr = 0;
            _VWL = "";
        }





		
		public string AdressAnrede
		{ 
			get { return _AdressAnrede; }
			set { // Maximale Länge = 25
			// Strings.Left returns the whole string when it is shorter than the limit. With limit
			// 25, a 30-character input keeps its first 25 characters and a 10-character input is
			// stored unchanged. The ?? operator turns null into "" before the cut.
			string newValue = Strings.Left(value ?? "", AdressAnredeMaxLen);
				// string.Equals compares ordinally and case-sensitively, so a change in letter
				// case alone counts as a change. Because the truncated text is compared,
				// re-assigning a string that differs only after position 25 raises nothing.
				if(!string.Equals(newValue, _AdressAnrede))
				{
					_AdressAnrede = newValue;
                    // The notification follows the field write, so a handler that reads
                    // AdressAnrede sees the new value.
                    OnPropertyChanged(AdressAnredePropertyName);
				}
			}
		}
		
		public bool AktivInPlanBZP
		{ 
			get { return _AktivInPlanBZP; }
			set {
				// Assigning the current value again skips the notification, so setting true twice
				// in a row raises one change.
				if(value != _AktivInPlanBZP)
				{
					_AktivInPlanBZP = value;
                    OnPropertyChanged(AktivInPlanBZPPropertyName);
				}
			}
		}
		
		public bool AktivInZeitApp
		{ 
			get { return _AktivInZeitApp; }
			set {
				if(value != _AktivInZeitApp)
				{
					_AktivInZeitApp = value;
                    OnPropertyChanged(AktivInZeitAppPropertyName);
				}
			}
		}
		
		public DateTime? AngelegtWann
		{ 
			get { return _AngelegtWann; }
			set {
				// The update is skipped only when both the old and the new value exist and are
				// equal. If either side is null, including null over null, the field is written
				// and the change is raised again.
				if (!(value.HasValue && _AngelegtWann.HasValue && value.Value == _AngelegtWann.Value))
				{
					_AngelegtWann = value;
					OnPropertyChanged(AngelegtWannPropertyName);
				}
			}
		}
		
		public string AngelegtWer
		{ 
			get { return _AngelegtWer; }
			set { // Maximale Länge = 50
			// With limit 50, a 60-character value is stored as its first 50 characters. Every
			// assignment passes through the same cut, so the stored text never exceeds
			// AngelegtWerMaxLen.
			string newValue = Strings.Left(value ?? "", AngelegtWerMaxLen);
				if(!string.Equals(newValue, _AngelegtWer))
				{
					_AngelegtWer = newValue;
                    OnPropertyChanged(AngelegtWerPropertyName);
				}
			}
		}
		
		public int AnzahlKinder
		{ 
			get { return _AnzahlKinder; }
			set {
				// No check keeps AnzahlKinder at zero or above; any int, including a negative one,
				// is stored and reported.
				if(value != _AnzahlKinder)
				{
					_AnzahlKinder = value;
                    OnPropertyChanged(AnzahlKinderPropertyName);
				}
			}
		}
		
		public string ArbeitszeitGruppenGuid
		{ 
			get { return _ArbeitszeitGruppenGuid; }
			set { // Maximale Länge = 36
			// Limit 36 is the length of a GUID in its hyphenated text form, so that form passes
			// whole. The braced 38-character form keeps only its first 36 characters, losing the
			// last hex digit and the closing brace.
			string newValue = Strings.Left(value ?? "", ArbeitszeitGruppenGuidMaxLen);
				if(!string.Equals(newValue, _ArbeitszeitGruppenGuid))
				{
					_ArbeitszeitGruppenGuid = newValue;
                    OnPropertyChanged(ArbeitszeitGruppenGuidPropertyName);
				}
			}
		}
		
		public double ArbeitszeitWoche
		{ 
			get { return _ArbeitszeitWoche; }
			set {
				// The double comparison is exact: 38.5 over 38.5 raises nothing, but 38.50000001
				// counts as a change. Assigning NaN raises a change every time, because NaN never
				// equals itself.
				if(value != _ArbeitszeitWoche)
				{
					_ArbeitszeitWoche = value;
                    OnPropertyChanged(ArbeitszeitWochePropertyName);
				}
			}
		}
		
		public int AuslastungPlaner
		{ 
			get { return _AuslastungPlaner; }
			set {
				// AuslastungPlaner has no bounds here; any int is stored as given.
				if(value != _AuslastungPlaner)
				{
					_AuslastungPlaner = value;
                    OnPropertyChanged(AuslastungPlanerPropertyName);
				}
			}
		}
		
		public string Bankleitzahl
		{ 
			get { return _Bankleitzahl; }
			set { // Maximale Länge = 15
			// With limit 15, a 20-character input keeps its first 15 characters. Spaces are not
			// trimmed and count toward the limit.
			string newValue = Strings.Left(value ?? "", BankleitzahlMaxLen);
				if(!string.Equals(newValue, _Bankleitzahl))
				{
					_Bankleitzahl = newValue;
                    OnPropertyChanged(BankleitzahlPropertyName);
				}
			}
		}
		
		public string BankName
		{ 
			get { return _BankName; }
			set { // Maximale Länge = 50
			// BankName follows the same pattern with limit 50. An empty string and null both end
			// up as "", so switching between them raises nothing.
			string newValue = Strings.Left(value ?? "", BankNameMaxLen);
				if(!string.Equals(newValue, _BankName))
				{
					_BankName = newValue;
                    OnPropertyChanged(BankNamePropertyName);
				}
			}
		}
		
		public string BerufErlernt
		{ 
			get { return _BerufErlernt; }
			set { // Maximale Länge = 100
			// With limit 100, free text is cut without regard to word boundaries, so a word can be
			// split at character 100.
			string newValue = Strings.Left(value ?? "", BerufErlerntMaxLen);
				if(!string.Equals(newValue, _BerufErlernt))
				{
					_BerufErlernt = newValue;
                    OnPropertyChanged(BerufErlerntPropertyName);
				}
			}
		}
		
		public string BIC
		{ 
			get { return _BIC; }
			set { // Maximale Länge = 11
			// With limit 11, an 8-character value passes whole and a 14-character input keeps its
			// first 11 characters. No format is checked.
			string newValue = Strings.Left(value ?? "", BICMaxLen);
				if(!string.Equals(newValue, _BIC))
				{
					_BIC = newValue;
                    OnPropertyChanged(BICPropertyName);
				}
			}
		}
		
		public string BildArchivDMSGUID
		{ 
			get { return _BildArchivDMSGUID; }
			set { // Maximale Länge = 40
			// Limit 40 is longer than a 36-character hyphenated GUID, so even the 38-character
			// braced form passes whole.
			string newValue = Strings.Left(value ?? "", BildArchivDMSGUIDMaxLen);
				if(!string.Equals(newValue, _BildArchivDMSGUID))
				{
					_BildArchivDMSGUID = newValue;
                    OnPropertyChanged(BildArchivDMSGUIDPropertyName);
				}
			}
		}
		
		public string BildPfad
		{ 
			get { return _BildPfad; }
			set { // Maximale Länge = 255
			// A path longer than 255 characters is cut silently rather than rejected, which leaves
			// a different, shortened path string.
			string newValue = Strings.Left(value ?? "", BildPfadMaxLen);
				if(!string.Equals(newValue, _BildPfad))
				{
					_BildPfad = newValue;
                    OnPropertyChanged(BildPfadPropertyName);
				}
			}
		}
		
		public string BriefAnsprech
		{ 
			get { return _BriefAnsprech; }
			set { // Maximale Länge = 50
			// BriefAnsprech is cut to 50 characters before the comparison, so repeated long inputs
			// that share their first 50 characters raise one change.
			string newValue = Strings.Left(value ?? "", BriefAnsprechMaxLen);
				if(!string.Equals(newValue, _BriefAnsprech))
				{
					_BriefAnsprech = newValue;
                    OnPropertyChanged(BriefAnsprechPropertyName);
				}
			}
		}
		
		public string BRZBetrieb
		{ 
			get { return _BRZBetrieb; }
			set { // Maximale Länge = 6
			// With limit 6, the input "1234567" is stored as "123456".
			string newValue = Strings.Left(value ?? "", BRZBetriebMaxLen);
				if(!string.Equals(newValue, _BRZBetrieb))
				{
					_BRZBetrieb = newValue;
                    OnPropertyChanged(BRZBetriebPropertyName);
				}
			}
		}
		
		public string CardID
		{ 
			get { return _CardID; }
			set { // Maximale Länge = 12
			// With limit 12, a 16-character input keeps its first 12 characters. Leading zeros
			// survive because the value stays a string.
			string newValue = Strings.Left(value ?? "", CardIDMaxLen);
				if(!string.Equals(newValue, _CardID))
				{
					_CardID = newValue;
                    OnPropertyChanged(CardIDPropertyName);
				}
			}
		}
		
		public DateTime? DatumAustritt
		{ 
			get { return _DatumAustritt; }
			set {
				// The same null rule as AngelegtWann applies. After storing, two notifications go
				// out: first DatumAustritt, then IstEingestellt, because the IstEingestellt getter
				// reads this value.
				if (!(value.HasValue && _DatumAustritt.HasValue && value.Value == _DatumAustritt.Value))
				{
					_DatumAustritt = value;
					OnPropertyChanged(DatumAustrittPropertyName);
					OnPropertyChanged(IstEingestelltPropertyName);
				}
			}
		}
		
		public DateTime? DatumEintritt
		{ 
			get { return _DatumEintritt; }
			set {
				// DatumEintritt follows the same null rule. A DateTime with a time of day is
				// unequal to the same date at midnight, so such a re-assignment counts as a
				// change. IstEingestellt is notified after DatumEintritt.
				if (!(value.HasValue && _DatumEintritt.HasValue && value.Value == _DatumEintritt.Value))
				{
					_DatumEintritt = value;
					OnPropertyChanged(DatumEintrittPropertyName);
					OnPropertyChanged(IstEingestelltPropertyName);
				}
			}
		}
		
		public string eMail1
		{ 
			get { return _eMail1; }
			set { // Maximale Länge = 100
			// Only the length is enforced, not the format: "a@b" passes, and a 120-character
			// address keeps its first 100 characters.
			string newValue = Strings.Left(value ?? "", eMail1MaxLen);
				if(!string.Equals(newValue, _eMail1))
				{
					_eMail1 = newValue;
                    OnPropertyChanged(eMail1PropertyName);
				}
			}
		}
		
		public string eMail2
		{ 
			get { return _eMail2; }
			set { // Maximale Länge = 100
			// eMail2 is independent of eMail1; nothing prevents both from holding the same
			// address.
			string newValue = Strings.Left(value ?? "", eMail2MaxLen);
				if(!string.Equals(newValue, _eMail2))
				{
					_eMail2 = newValue;
                    OnPropertyChanged(eMail2PropertyName);
				}
			}
		}
		
		public bool ExportLohn
		{ 
			get { return _ExportLohn; }
			set {
				// ExportLohn starts false from the constructor, so assigning false to a new
				// instance raises nothing.
				if(value != _ExportLohn)
				{
					_ExportLohn = value;
                    OnPropertyChanged(ExportLohnPropertyName);
				}
			}
		}
		
		public string Familienstand
		{ 
			get { return _Familienstand; }
			set { // Maximale Länge = 50
			// Familienstand is free text up to 50 characters, with no fixed set of allowed values.
			string newValue = Strings.Left(value ?? "", FamilienstandMaxLen);
				if(!string.Equals(newValue, _Familienstand))
				{
					_Familienstand = newValue;
                    OnPropertyChanged(FamilienstandPropertyName);
				}
			}
		}
		
		public int FirmenNr
		{ 
			get { return _FirmenNr; }
			set {
				// FirmenNr is a plain int, and 0 is the constructor's default, so assigning 0 to a
				// new instance raises nothing.
				if(value != _FirmenNr)
				{
					_FirmenNr = value;
                    OnPropertyChanged(FirmenNrPropertyName);
				}
			}
		}
		
		public string Fuehrerschein
		{ 
			get { return _Fuehrerschein; }
			set { // Maximale Länge = 100
			// Fuehrerschein is cut to 100 characters with the same ordinal, case-sensitive
			// comparison as the other string setters.
			string newValue = Strings.Left(value ?? "", FuehrerscheinMaxLen);
				if(!string.Equals(newValue, _Fuehrerschein))
				{
					_Fuehrerschein = newValue;
                    OnPropertyChanged(FuehrerscheinPropertyName);
				}
			}
		}
		
		public DateTime? GeaendertWann
		{ 
			get { return _GeaendertWann; }
			set {
				// DateTime equality compares ticks only and ignores Kind, so a UTC value and a
				// local value with the same ticks count as equal and raise nothing.
				if (!(value.HasValue && _GeaendertWann.HasValue && value.Value == _GeaendertWann.Value))
				{
					_GeaendertWann = value;
					OnPropertyChanged(GeaendertWannPropertyName);
				}
			}
		}
		
		public string GeaendertWer
		{ 
			get { return _GeaendertWer; }
			set { // Maximale Länge = 50
			// GeaendertWer is cut to 50 characters. Nothing here sets it or GeaendertWann
			// automatically when other properties change.
			string newValue = Strings.Left(value ?? "", GeaendertWerMaxLen);
				if(!string.Equals(newValue, _GeaendertWer))
				{
					_GeaendertWer = newValue;
                    OnPropertyChanged(GeaendertWerPropertyName);
				}
			}
		}
		
		public string Geburtsort
		{ 
			get { return _Geburtsort; }
			set { // Maximale Länge = 100
			// Geburtsort is cut at 100 characters and stored as given otherwise.
			string newValue = Strings.Left(value ?? "", GeburtsortMaxLen);
				if(!string.Equals(newValue, _Geburtsort))
				{
					_Geburtsort = newValue;
                    OnPropertyChanged(GeburtsortPropertyName);
				}
			}
		}
		
		public DateTime? Geburtstag
		{ 
			get { return _Geburtstag; }
			set {
				// No check requires Geburtstag to lie in the past or before DatumEintritt; any
				// DateTime or null is accepted.
				if (!(value.HasValue && _Geburtstag.HasValue && value.Value == _Geburtstag.Value))
				{
					_Geburtstag = value;
					OnPropertyChanged(GeburtstagPropertyName);
				}
			}
		}
		
		public string IBAN
		{ 
			get { return _IBAN; }
			set { // Maximale Länge = 34
			// With limit 34, a value written with grouping spaces can be longer than 34 characters
			// and lose its last characters, because the spaces count toward the limit.
			string newValue = Strings.Left(value ?? "", IBANMaxLen);
				if(!string.Equals(newValue, _IBAN))
				{
					_IBAN = newValue;
                    OnPropertyChanged(IBANPropertyName);
				}
			}
		}
		
		public bool IstEingestellt
		{ 
			get {
				// The result is true when neither date is set, or when DatumEintritt is on or
				// before today and DatumAustritt is on or after today, so an exit dated today
				// still counts. DateAndTime.Today is midnight of the current day, so a
				// DatumEintritt of today at 08:00 lies after it and yields false until the next
				// day. The short-circuit || means each comparison runs only with a non-null value.
				return ((DatumEintritt == null) || (DatumEintritt <= DateAndTime.Today)) && ((DatumAustritt == null) || (DatumAustritt >= DateAndTime.Today)) ;
			}
		}
		
		public bool Kirchensteuer
		{ 
			get { return _Kirchensteuer; }
			set {
				// Kirchensteuer is a plain flag; the same value assigned twice raises one change.
				if(value != _Kirchensteuer)
				{
					_Kirchensteuer = value;
                    OnPropertyChanged(KirchensteuerPropertyName);
				}
			}
		}
		
		public string Kontonummer
		{ 
			get { return _Kontonummer; }
			set { // Maximale Länge = 15
			// With limit 15, an account number longer than 15 characters loses its trailing
			// characters.
			string newValue = Strings.Left(value ?? "", KontonummerMaxLen);
				if(!string.Equals(newValue, _Kontonummer))
				{
					_Kontonummer = newValue;
                    OnPropertyChanged(KontonummerPropertyName);
				}
			}
		}
		
		public string Krankenkasse
		{ 
			get { return _Krankenkasse; }
			set { // Maximale Länge = 100
			// Krankenkasse is free text cut at 100 characters.
			string newValue = Strings.Left(value ?? "", KrankenkasseMaxLen);
				if(!string.Equals(newValue, _Krankenkasse))
				{
					_Krankenkasse = newValue;
                    OnPropertyChanged(KrankenkassePropertyName);
				}
			}
		}
		
		public double KrankTage
		{ 
			get { return _KrankTage; }
			set {
				// Because KrankTage is a double, fractional values such as 0.5 are kept. No lower
				// bound is enforced.
				if(value != _KrankTage)
				{
					_KrankTage = value;
                    OnPropertyChanged(KrankTagePropertyName);
				}
			}
		}
		
		public string LeistNr
		{ 
			get { return _LeistNr; }
			set { // Maximale Länge = 20
			// With limit 20, a 25-character input keeps its first 20 characters.
			string newValue = Strings.Left(value ?? "", LeistNrMaxLen);
				if(!string.Equals(newValue, _LeistNr))
				{
					_LeistNr = newValue;
                    OnPropertyChanged(LeistNrPropertyName);
				}
			}
		}
		
		public string LohnartZeitAppAbweichend
		{ 
			get { return _LohnartZeitAppAbweichend; }
			set { // Maximale Länge = 4
			// With limit 4, the input "12345" is stored as "1234".
			string newValue = Strings.Left(value ?? "", LohnartZeitAppAbweichendMaxLen);
				if(!string.Equals(newValue, _LohnartZeitAppAbweichend))
				{
					_LohnartZeitAppAbweichend = newValue;
                    OnPropertyChanged(LohnartZeitAppAbweichendPropertyName);
				}
			}
		}
		
		public string MitarbeiterGUID
		{ 
			get { return _MitarbeiterGUID; }
			set { // Maximale Länge = 36
			// Because the comparison is ordinal, the same GUID in upper case and in lower case
			// counts as a change and raises a notification.
			string newValue = Strings.Left(value ?? "", MitarbeiterGUIDMaxLen);
				if(!string.Equals(newValue, _MitarbeiterGUID))
				{
					_MitarbeiterGUID = newValue;
                    OnPropertyChanged(MitarbeiterGUIDPropertyName);
				}
			}
		}
		
		public string Mobil1
		{ 
			get { return _Mobil1; }
			set { // Maximale Länge = 20
			// Mobil1 checks no format; characters such as "+" and spaces count toward the
			// 20-character limit.
			string newValue = Strings.Left(value ?? "", Mobil1MaxLen);
				if(!string.Equals(newValue, _Mobil1))
				{
					_Mobil1 = newValue;
                    OnPropertyChanged(Mobil1PropertyName);
				}
			}
		}
		
		public string Mobil2
		{ 
			get { return _Mobil2; }
			set { // Maximale Länge = 20
			// Mobil2 is cut at 20 characters, independently of Mobil1.
			string newValue = Strings.Left(value ?? "", Mobil2MaxLen);
				if(!string.Equals(newValue, _Mobil2))
				{
					_Mobil2 = newValue;
                    OnPropertyChanged(Mobil2PropertyName);
				}
			}
		}
		
		public string Name1
		{ 
			get { return _Name1; }
			set { // Maximale Länge = 40
			// With limit 40, a 45-character name keeps its first 40 characters. A later input that
			// differs only in characters 41 to 45 compares equal and raises nothing.
			string newValue = Strings.Left(value ?? "", Name1MaxLen);
				if(!string.Equals(newValue, _Name1))
				{
					_Name1 = newValue;
                    OnPropertyChanged(Name1PropertyName);
				}
			}
		}
		
		public string Name2
		{ 
			get { return _Name2; }
			set { // Maximale Länge = 40
			// Name2 to Name4 each have their own 40-character limit; nothing combines or checks
			// them against each other.
			string newValue = Strings.Left(value ?? "", Name2MaxLen);
				if(!string.Equals(newValue, _Name2))
				{
					_Name2 = newValue;
                    OnPropertyChanged(Name2PropertyName);
				}
			}
		}
		
		public string Name3
		{ 
			get { return _Name3; }
			set { // Maximale Länge = 40
			string newValue = Strings.Left(value ?? "", Name3MaxLen);
				if(!string.Equals(newValue, _Name3))
				{
					_Name3 = newValue;
                    OnPropertyChanged(Name3PropertyName);
				}
			}
		}
		
		public string Name4
		{ 
			get { return _Name4; }
			set { // Maximale Länge = 40
			string newValue = Strings.Left(value ?? "", Name4MaxLen);
				if(!string.Equals(newValue, _Name4))
				{
					_Name4 = newValue;
                    OnPropertyChanged(Name4PropertyName);
				}
			}
		}
		
		public string Nationalitaet
		{ 
			get { return _Nationalitaet; }
			set { // Maximale Länge = 50
			string newValue = Strings.Left(value ?? "", NationalitaetMaxLen);
				if(!string.Equals(newValue, _Nationalitaet))
				{
					_Nationalitaet = newValue;
                    OnPropertyChanged(NationalitaetPropertyName);
				}
			}
		}
		
		public string NKZ
		{ 
			get { return _NKZ; }
			set { // Maximale Länge = 3
			// With limit 3, the input "ABCD" is stored as "ABC".
			string newValue = Strings.Left(value ?? "", NKZMaxLen);
				if(!string.Equals(newValue, _NKZ))
				{
					_NKZ = newValue;
                    OnPropertyChanged(NKZPropertyName);
				}
			}
		}
		
		public string NotizenAdresse
		{ 
			get { return _NotizenAdresse; }
			set {
			// Only null is replaced here; no length cut is applied, so text of any length is
			// stored in full.
			string newValue = value ?? "";
				if(!string.Equals(newValue, _NotizenAdresse))
				{
					_NotizenAdresse = newValue;
                    OnPropertyChanged(NotizenAdressePropertyName);
				}
			}
		}
		
		public string NotizenPerson
		{ 
			get { return _NotizenPerson; }
			set {
			// NotizenPerson behaves like NotizenAdresse: it replaces null with "" and compares the
			// full, uncut text.
			string newValue = value ?? "";
				if(!string.Equals(newValue, _NotizenPerson))
				{
					_NotizenPerson = newValue;
                    OnPropertyChanged(NotizenPersonPropertyName);
				}
			}
		}
		
		public string Nummer
		{ 
			get { return _Nummer; }
			set { // Maximale Länge = 4
			// Nummer is a string limited to 4 characters, so "0042" keeps its leading zeros and
			// "12345" becomes "1234".
			string newValue = Strings.Left(value ?? "", NummerMaxLen);
				if(!string.Equals(newValue, _Nummer))
				{
					_Nummer = newValue;
                    OnPropertyChanged(NummerPropertyName);
				}
			}
		}
		
		public string Ort
		{ 
			get { return _Ort; }
			set { // Maximale Länge = 40
			// Ort is cut at 40 characters, the same limit as Strasse.
			string newValue = Strings.Left(value ?? "", OrtMaxLen);
				if(!string.Equals(newValue, _Ort))
				{
					_Ort = newValue;
                    OnPropertyChanged(OrtPropertyName);
				}
			}
		}
		
		public string Personalnummer
		{ 
			get { return _Personalnummer; }
			set { // Maximale Länge = 10
			// With limit 10, a 12-character input keeps its first 10 characters; no uniqueness is
			// checked here.
			string newValue = Strings.Left(value ?? "", PersonalnummerMaxLen);
				if(!string.Equals(newValue, _Personalnummer))
				{
					_Personalnummer = newValue;
                    OnPropertyChanged(PersonalnummerPropertyName);
				}
			}
		}
		
		public string PLZ1
		{ 
			get { return _PLZ1; }
			set { // Maximale Länge = 5
			// With limit 5, "123456" becomes "12345". Leading zeros are kept because the value is
			// a string.
			string newValue = Strings.Left(value ?? "", PLZ1MaxLen);
				if(!string.Equals(newValue, _PLZ1))
				{
					_PLZ1 = newValue;
                    OnPropertyChanged(PLZ1PropertyName);
				}
			}
		}
		
		public string PLZ2
		{ 
			get { return _PLZ2; }
			set { // Maximale Länge = 5
			// PLZ2 has its own 5-character limit and is independent of PLZ1.
			string newValue = Strings.Left(value ?? "", PLZ2MaxLen);
				if(!string.Equals(newValue, _PLZ2))
				{
					_PLZ2 = newValue;
                    OnPropertyChanged(PLZ2PropertyName);
				}
			}
		}
		
		public string Postfach
		{ 
			get { return _Postfach; }
			set { // Maximale Länge = 10
			// Postfach is cut at 10 characters.
			string newValue = Strings.Left(value ?? "", PostfachMaxLen);
				if(!string.Equals(newValue, _Postfach))
				{
					_Postfach = newValue;
                    OnPropertyChanged(PostfachPropertyName);
				}
			}
		}
		
		public int RecordNr
		{ 
			get { return _RecordNr; }
			set {
				// RecordNr starts at 0, so assigning 0 to a new instance raises nothing; any other
				// int is stored and reported.
				if(value != _RecordNr)
				{
					_RecordNr = value;
                    OnPropertyChanged(RecordNrPropertyName);
				}
			}
		}
		
		public string RentenVersNr
		{ 
			get { return _RentenVersNr; }
			set { // Maximale Länge = 50
			// RentenVersNr is cut at 50 characters and keeps any spaces it contains.
			string newValue = Strings.Left(value ?? "", RentenVersNrMaxLen);
				if(!string.Equals(newValue, _RentenVersNr))
				{
					_RentenVersNr = newValue;
                    OnPropertyChanged(RentenVersNrPropertyName);
				}
			}
		}
		
		public string SBSFirmenNr
		{ 
			get { return _SBSFirmenNr; }
			set { // Maximale Länge = 5
			// Unlike the int FirmenNr, SBSFirmenNr is text limited to 5 characters, so leading
			// zeros survive.
			string newValue = Strings.Left(value ?? "", SBSFirmenNrMaxLen);
				if(!string.Equals(newValue, _SBSFirmenNr))
				{
					_SBSFirmenNr = newValue;
                    OnPropertyChanged(SBSFirmenNrPropertyName);
				}
			}
		}
		
		public string ScanndyID
		{ 
			get { return _ScanndyID; }
			set { // Maximale Länge = 4
			// With limit 4, a 5-character input loses its last character.
			string newValue = Strings.Left(value ?? "", ScanndyIDMaxLen);
				if(!string.Equals(newValue, _ScanndyID))
				{
					_ScanndyID = newValue;
                    OnPropertyChanged(ScanndyIDPropertyName);
				}
			}
		}
		
		public byte Status
		{ 
			get { return _Status; }
			set {
				// Byte comparison is exact; assigning 0 to a new instance matches the
				// constructor's value and raises nothing.
				if(value != _Status)
				{
					_Status = value;
                    OnPropertyChanged(StatusPropertyName);
				}
			}
		}
		
		public string SteuerIdentNr
		{ 
			get { return _SteuerIdentNr; }
			set { // Maximale Länge = 100
			// SteuerIdentNr is cut at 100 characters, with no format check.
			string newValue = Strings.Left(value ?? "", SteuerIdentNrMaxLen);
				if(!string.Equals(newValue, _SteuerIdentNr))
				{
					_SteuerIdentNr = newValue;
                    OnPropertyChanged(SteuerIdentNrPropertyName);
				}
			}
		}
		
		public string Steuerklasse
		{ 
			get { return _Steuerklasse; }
			set { // Maximale Länge = 10
			// Steuerklasse is text, not a number, and is cut at 10 characters.
			string newValue = Strings.Left(value ?? "", SteuerklasseMaxLen);
				if(!string.Equals(newValue, _Steuerklasse))
				{
					_Steuerklasse = newValue;
                    OnPropertyChanged(SteuerklassePropertyName);
				}
			}
		}
		
		public string Strasse
		{ 
			get { return _Strasse; }
			set { // Maximale Länge = 40
			// With limit 40, a street line of 48 characters keeps its first 40, house number
			// included if it falls inside them.
			string newValue = Strings.Left(value ?? "", StrasseMaxLen);
				if(!string.Equals(newValue, _Strasse))
				{
					_Strasse = newValue;
                    OnPropertyChanged(StrassePropertyName);
				}
			}
		}
		
		public string Telefax
		{ 
			get { return _Telefax; }
			set { // Maximale Länge = 20
			// Telefax is cut at 20 characters, the same limit as the phone fields.
			string newValue = Strings.Left(value ?? "", TelefaxMaxLen);
				if(!string.Equals(newValue, _Telefax))
				{
					_Telefax = newValue;
                    OnPropertyChanged(TelefaxPropertyName);
				}
			}
		}
		
		public string Telefon1
		{ 
			get { return _Telefon1; }
			set { // Maximale Länge = 20
			// Telefon1 and Telefon2 are cut separately at 20 characters each.
			string newValue = Strings.Left(value ?? "", Telefon1MaxLen);
				if(!string.Equals(newValue, _Telefon1))
				{
					_Telefon1 = newValue;
                    OnPropertyChanged(Telefon1PropertyName);
				}
			}
		}
		
		public string Telefon2
		{ 
			get { return _Telefon2; }
			set { // Maximale Länge = 20
			string newValue = Strings.Left(value ?? "", Telefon2MaxLen);
				if(!string.Equals(newValue, _Telefon2))
				{
					_Telefon2 = newValue;
                    OnPropertyChanged(Telefon2PropertyName);
				}
			}
		}
		
		public string TomTomID
		{ 
			get { return _TomTomID; }
			set { // Maximale Länge = 4
			// With limit 4, a 6-character input keeps its first 4 characters.
			string newValue = Strings.Left(value ?? "", TomTomIDMaxLen);
				if(!string.Equals(newValue, _TomTomID))
				{
					_TomTomID = newValue;
                    OnPropertyChanged(TomTomIDPropertyName);
				}
			}
		}
		
		public double UrlaubGenommen
		{ 
			get { return _UrlaubGenommen; }
			set {
				// No relation to UrlaubGesamt is enforced, so UrlaubGenommen may exceed it or
				// become negative.
				if(value != _UrlaubGenommen)
				{
					_UrlaubGenommen = value;
                    OnPropertyChanged(UrlaubGenommenPropertyName);
				}
			}
		}
		
		public double UrlaubGesamt
		{ 
			get { return _UrlaubGesamt; }
			set {
				// UrlaubGesamt is compared exactly as a double, so 30 and 30.0 are equal and raise
				// nothing.
				if(value != _UrlaubGesamt)
				{
					_UrlaubGesamt = value;
                    OnPropertyChanged(UrlaubGesamtPropertyName);
				}
			}
		}
		
		public double UrlaubRestVorjahr
		{ 
			get { return _UrlaubRestVorjahr; }
			set {
				// UrlaubRestVorjahr is stored independently; nothing here adds it to UrlaubGesamt.
				if(value != _UrlaubRestVorjahr)
				{
					_UrlaubRestVorjahr = value;
                    OnPropertyChanged(UrlaubRestVorjahrPropertyName);
				}
			}
		}
		
		public string VWL
		{ 
			get { return _VWL; }
			set { // Maximale Länge = 150
			// With limit 150, a 200-character text keeps its first 150 characters. This is the
			// longest cut here after BildPfad's 255.
			string newValue = Strings.Left(value ?? "", VWLMaxLen);
				if(!string.Equals(newValue, _VWL))
				{
					_VWL = newValue;
                    OnPropertyChanged(VWLPropertyName);
				}
			}
		}

    }
}
