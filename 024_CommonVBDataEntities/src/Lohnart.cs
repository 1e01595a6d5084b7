/*
 * Holds one wage-type record as a set of change-notifying properties. Each string setter turns
 * null into an empty string, cuts the text to a fixed maximum length, and only then compares it
 * with the stored value. Numeric and boolean setters compare the new value directly. A setter
 * calls OnPropertyChanged with the matching name constant only when the stored value really
 * changes, so repeating the same assignment raises nothing. The constructor sets every field to a
 * known start value, and together with the null mapping this keeps every string property non-null.
 */
using Common.VB.Classes;
using Microsoft.VisualBasic;

namespace Common.VB.Data.Entities;

public class Lohnart : PropertyChangedBase
{
    /// <summary>
    /// The MaxLen constants give the truncation limits. The PropertyName constants give the exact
    /// names passed to OnPropertyChanged. Each name string matches its property, so renaming a
    /// property means updating its constant as well.
    /// </summary>
    public const int BeschreibungZeitAppMaxLen = 40;
    public const string BeschreibungZeitAppPropertyName = "BeschreibungZeitApp";
    public const int BezeichnungMaxLen = 40;
    public const string BezeichnungPropertyName = "Bezeichnung";
    public const int BRZLohnartMaxLen = 3;
    public const string BRZLohnartPropertyName = "BRZLohnart";
    public const string BRZSymbolBezahltPropertyName = "BRZSymbolBezahlt";
    public const int BRZSymbolMaxLen = 3;
    public const string BRZSymbolMitStundenPropertyName = "BRZSymbolMitStunden";
    public const string BRZSymbolPropertyName = "BRZSymbol";
    public const int DatevAusfallschluesselMaxLen = 10;
    public const string DatevAusfallschluesselPropertyName = "DatevAusfallschluessel";
    public const int DatevLohnartMaxLen = 4;
    public const string DatevLohnartPropertyName = "DatevLohnart";
    public const string ExportLohnPropertyName = "ExportLohn";
    public const string FaktorPropertyName = "Faktor";
    public const string FestbetragPropertyName = "Festbetrag";
    public const string IsDefaultPropertyName = "IsDefault";
    public const string LohnartTypPropertyName = "LohnartTyp";
    public const int NummerMaxLen = 4;
    public const string NummerPropertyName = "Nummer";
    public const string RecordNrPropertyName = "RecordNr";
    public const string ReihenfolgePropertyName = "Reihenfolge";
    public const string StundenNichtRechnenPropertyName = "StundenNichtRechnen";
    /// <summary>
    /// Only the constructor and the setters below write these backing fields. That is what keeps
    /// the truncation and null rules true for every stored value.
    /// </summary>
    private string _BeschreibungZeitApp;
    private string _Bezeichnung;
    private string _BRZLohnart;
    private string _BRZSymbol;
    private bool _BRZSymbolBezahlt;
    private bool _BRZSymbolMitStunden;
    private string _DatevAusfallschluessel;
    private string _DatevLohnart;
    private bool _ExportLohn;
    private double _Faktor;
    private double _Festbetrag;
    private bool _IsDefault;
    private int _LohnartTyp;
    private string _Nummer;
    private int _RecordNr;
    private int _Reihenfolge;
    private bool _StundenNichtRechnen;

    /// <summary>
    /// Sets every string to an empty string and every number and flag to zero or false. A new
    /// instance therefore reads the same as one whose setters were given null, zero or false.
    /// </summary>
    public Lohnart()
    {
        _BeschreibungZeitApp = "";
        _Bezeichnung = "";
        _BRZLohnart = "";
        _BRZSymbol = "";
        _BRZSymbolBezahlt = false;
        _BRZSymbolMitStunden = false;
        _DatevAusfallschluessel = "";
        _DatevLohnart = "";
        _ExportLohn = false;
        _Faktor = 0d;
        _Festbetrag = 0d;
        _IsDefault = false;
        _LohnartTyp = 0;
        _Nummer = "";
        _RecordNr = 0;
        _Reihenfolge = 0;
        _StundenNichtRechnen = false;
    }

    public string BeschreibungZeitApp
    {
        get
        {
            return _BeschreibungZeitApp;
        }

        set
        {
            // Strings.Left returns the whole text when it is shorter than the limit, so only
            // overlong input is shortened. The limit 40 is written here as a literal that matches
            // BeschreibungZeitAppMaxLen, so the two must change together.
            var converted = Strings.Left(value ?? "", 40);
            // The comparison is ordinal and case-sensitive and runs on the already shortened text.
            // Changing "abc" to "ABC" raises a notification, while assigning null to an empty
            // field does not.
            if (!string.Equals(converted, _BeschreibungZeitApp))
            {
                _BeschreibungZeitApp = converted;
                OnPropertyChanged(BeschreibungZeitAppPropertyName);
            }
        }
    }

    public string Bezeichnung
    {
        get
        {
            return _Bezeichnung;
        }

        set
        {
            var converted = Strings.Left(value ?? "", 40);
            if (!string.Equals(converted, _Bezeichnung))
            {
                _Bezeichnung = converted;
                OnPropertyChanged(BezeichnungPropertyName);
            }
        }
    }

    public string BRZLohnart
    {
        get
        {
            return _BRZLohnart;
        }

        set
        {
            // Uses the same pattern with a three-character limit, matching BRZLohnartMaxLen:
            // assigning "ABCD" stores "ABC".
            var converted = Strings.Left(value ?? "", 3);
            if (!string.Equals(converted, _BRZLohnart))
            {
                _BRZLohnart = converted;
                OnPropertyChanged(BRZLohnartPropertyName);
            }
        }
    }

    public string BRZSymbol
    {
        get
        {
            return _BRZSymbol;
        }

        set
        {
            var converted = Strings.Left(value ?? "", 3);
            if (!string.Equals(converted, _BRZSymbol))
            {
                _BRZSymbol = converted;
                OnPropertyChanged(BRZSymbolPropertyName);
            }
        }
    }

    public bool BRZSymbolBezahlt
    {
        get
        {
            return _BRZSymbolBezahlt;
        }

        set
        {
            // A flag notifies only when it actually flips, so setting it to true twice in a row
            // raises one notification.
            if (value != _BRZSymbolBezahlt)
            {
                _BRZSymbolBezahlt = value;
                OnPropertyChanged(BRZSymbolBezahltPropertyName);
            }
        }
    }

    public bool BRZSymbolMitStunden
    {
        get
        {
            return _BRZSymbolMitStunden;
        }

        set
        {
            if (value != _BRZSymbolMitStunden)
            {
                _BRZSymbolMitStunden = value;
                OnPropertyChanged(BRZSymbolMitStundenPropertyName);
            }
        }
    }

    public string DatevAusfallschluessel
    {
        get
        {
            return _DatevAusfallschluessel;
        }

        set
        {
            // This setter takes its limit from DatevAusfallschluesselMaxLen instead of a literal,
            // so it keeps ten characters.
            var converted = Strings.Left(value ?? "", DatevAusfallschluesselMaxLen);
            if (!string.Equals(converted, _DatevAusfallschluessel))
            {
                _DatevAusfallschluessel = converted;
                OnPropertyChanged(DatevAusfallschluesselPropertyName);
            }
        }
    }

    public string DatevLohnart
    {
        get
        {
            return _DatevLohnart;
        }

        set
        {
            // Has a four-character limit, matching DatevLohnartMaxLen, so the input "12345" is
            // stored as "1234".
            var converted = Strings.Left(value ?? "", 4);
            if (!string.Equals(converted, _DatevLohnart))
            {
                _DatevLohnart = converted;
                OnPropertyChanged(DatevLohnartPropertyName);
            }
        }
    }

    public bool ExportLohn
    {
        get
        {
            return _ExportLohn;
        }

        set
        {
            if (value != _ExportLohn)
            {
                _ExportLohn = value;
                OnPropertyChanged(ExportLohnPropertyName);
            }
        }
    }

    public double Faktor
    {
        get
        {
            return _Faktor;
        }

        set
        {
            // The comparison is exact floating-point. The sum 0.1 + 0.2 differs from 0.3 and so
            // counts as a change. NaN never equals itself, so assigning NaN raises a notification
            // on every set.
            if (value != _Faktor)
            {
                _Faktor = value;
                OnPropertyChanged(FaktorPropertyName);
            }
        }
    }

    public double Festbetrag
    {
        get
        {
            return _Festbetrag;
        }

        set
        {
            // Uses the same exact comparison as Faktor. Assigning -0.0 while the field holds 0.0
            // compares as equal and raises nothing.
            if (value != _Festbetrag)
            {
                _Festbetrag = value;
                OnPropertyChanged(FestbetragPropertyName);
            }
        }
    }

    public bool IsDefault
    {
        get
        {
            return _IsDefault;
        }

        set
        {
            if (value != _IsDefault)
            {
                _IsDefault = value;
                OnPropertyChanged(IsDefaultPropertyName);
            }
        }
    }

    public int LohnartTyp
    {
        get
        {
            return _LohnartTyp;
        }

        set
        {
            // Performs no range check, so any int, including a negative one, is stored and
            // announced.
            if (value != _LohnartTyp)
            {
                _LohnartTyp = value;
                OnPropertyChanged(LohnartTypPropertyName);
            }
        }
    }

    public string Nummer
    {
        get
        {
            return _Nummer;
        }

        set
        {
            // Truncation happens before the comparison. If the field holds "1234", assigning
            // "12345" shortens to the same text and raises no notification.
            var converted = Strings.Left(value ?? "", 4);
            if (!string.Equals(converted, _Nummer))
            {
                _Nummer = converted;
                OnPropertyChanged(NummerPropertyName);
            }
        }
    }

    public int RecordNr
    {
        get
        {
            return _RecordNr;
        }

        set
        {
            // The constructor starts RecordNr at zero, so setting zero on a fresh instance raises
            // nothing.
            if (value != _RecordNr)
            {
                _RecordNr = value;
                OnPropertyChanged(RecordNrPropertyName);
            }
        }
    }

    public int Reihenfolge
    {
        get
        {
            return _Reihenfolge;
        }

        set
        {
            // Enforces no ordering or uniqueness, so several instances can hold the same
            // Reihenfolge value.
            if (value != _Reihenfolge)
            {
                _Reihenfolge = value;
                OnPropertyChanged(ReihenfolgePropertyName);
            }
        }
    }

    public bool StundenNichtRechnen
    {
        get
        {
            return _StundenNichtRechnen;
        }

        set
        {
            if (value != _StundenNichtRechnen)
            {
                _StundenNichtRechnen = value;
                OnPropertyChanged(StundenNichtRechnenPropertyName);
            }
        }
    }
}
