' Keeps one employee's master data in private fields behind properties that report changes through
' the inherited OnPropertyChanged. Each setter brings the incoming value into its stored form,
' compares it with the field and, only on a difference, writes the field before passing the
' property's name, so a handler that reads the property back already sees the new value. Most
' string setters cut to a fixed length with Left, and the two note setters only replace Nothing.
' IstEingestellt stores nothing: it is derived from the entry and exit dates and the current day,
' so both date setters announce it too. No setter reads another property.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities

''' <summary>
''' Master record of one employee, bound to views through change notification. Every setter first
''' normalizes the incoming value and only raises PropertyChanged when the stored value really
''' differs, so re-assigning the same value is silent.
''' </summary>
Public Class Mitarbeiter
    Inherits PropertyChangedBase

#Region "Constants"

    ''' <summary>
    ''' Each MaxLen constant is the length the matching setter cuts its value to. Each PropertyName
    ''' constant must equal the string passed to OnPropertyChanged, because listeners compare by
    ''' name; renaming a property means changing both.
    ''' </summary>
    Public Const AdressAnredeMaxLen As Integer = 25
    ''' <summary>
    ''' Every setter passes a literal string to OnPropertyChanged instead of these constants, so
    ''' each name exists twice in the class. A listener that compares the reported name with a
    ''' constant only reacts while both spellings agree. eMail1 and eMail2 start with a lower-case
    ''' letter in both places.
    ''' </summary>
    Public Const AdressAnredePropertyName As String = "AdressAnrede"
    ''' <summary>
    ''' Boolean, Integer, Double, Byte and Date properties get only a name constant and no MaxLen,
    ''' because their setters cut nothing.
    ''' </summary>
    Public Const AktivInPlanBZPPropertyName As String = "AktivInPlanBZP"
    Public Const AktivInZeitAppPropertyName As String = "AktivInZeitApp"
    ''' <summary>
    ''' AngelegtWann, GeaendertWann, Geburtstag and the two employment dates are nullable, but only
    ''' the two employment dates feed IstEingestellt.
    ''' </summary>
    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Public Const AngelegtWerMaxLen As Integer = 50
    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Const AnzahlKinderPropertyName As String = "AnzahlKinder"
    ''' <summary>
    ''' Equal to MitarbeiterGUIDMaxLen, so a group reference holds the same number of characters as
    ''' an employee key, and the same cut rule applies to both.
    ''' </summary>
    Public Const ArbeitszeitGruppenGuidMaxLen As Integer = 36
    Public Const ArbeitszeitGruppenGuidPropertyName As String = "ArbeitszeitGruppenGuid"
    ''' <summary>
    ''' The Double allows fractional values such as 38.5; nothing limits, rounds or range-checks it.
    ''' </summary>
    Public Const ArbeitszeitWochePropertyName As String = "ArbeitszeitWoche"
    Public Const AuslastungPlanerPropertyName As String = "AuslastungPlaner"
    ''' <summary>
    ''' BankleitzahlMaxLen and KontonummerMaxLen are both 15, while IBAN allows 34 and BIC allows
    ''' 11. The setters do not check that the account fields agree with each other.
    ''' </summary>
    Public Const BankleitzahlMaxLen As Integer = 15
    Public Const BankleitzahlPropertyName As String = "Bankleitzahl"
    Public Const BankNameMaxLen As Integer = 50
    Public Const BankNamePropertyName As String = "BankName"
    Public Const BerufErlerntMaxLen As Integer = 100
    Public Const BerufErlerntPropertyName As String = "BerufErlernt"
    ''' <summary>
    ''' A BIC has 8 or 11 characters, so 11 covers both forms.
    ''' </summary>
    Public Const BICMaxLen As Integer = 11
    Public Const BICPropertyName As String = "BIC"
    ''' <summary>
    ''' At 40 this is wider than the 36 used for the other GUID-named fields, so a 36-character
    ''' value fits whole, and so does one of 38 characters in braces.
    ''' </summary>
    Public Const BildArchivDMSGUIDMaxLen As Integer = 40
    Public Const BildArchivDMSGUIDPropertyName As String = "BildArchivDMSGUID"
    ''' <summary>
    ''' A longer path is not refused but kept as its first 255 characters, so the stored text may
    ''' then name a different or a missing file.
    ''' </summary>
    Public Const BildPfadMaxLen As Integer = 255
    Public Const BildPfadPropertyName As String = "BildPfad"
    Public Const BriefAnsprechMaxLen As Integer = 50
    Public Const BriefAnsprechPropertyName As String = "BriefAnsprech"
    ''' <summary>
    ''' This is one of the shortest limits: a 7-character input silently loses its last character.
    ''' </summary>
    Public Const BRZBetriebMaxLen As Integer = 6
    Public Const BRZBetriebPropertyName As String = "BRZBetrieb"
    Public Const CardIDMaxLen As Integer = 12
    Public Const CardIDPropertyName As String = "CardID"
    ''' <summary>
    ''' No MaxLen exists for the date properties, since a Date? has no length to cut.
    ''' </summary>
    Public Const DatumAustrittPropertyName As String = "DatumAustritt"
    Public Const DatumEintrittPropertyName As String = "DatumEintritt"
    ''' <summary>
    ''' Both e-mail limits are 100, and the setters store any text up to that length without
    ''' checking its form.
    ''' </summary>
    Public Const eMail1MaxLen As Integer = 100
    Public Const eMail1PropertyName As String = "eMail1"
    Public Const eMail2MaxLen As Integer = 100
    Public Const eMail2PropertyName As String = "eMail2"
    Public Const ExportLohnPropertyName As String = "ExportLohn"
    Public Const FamilienstandMaxLen As Integer = 50
    Public Const FamilienstandPropertyName As String = "Familienstand"
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    Public Const FuehrerscheinMaxLen As Integer = 100
    Public Const FuehrerscheinPropertyName As String = "Fuehrerschein"
    Public Const GeaendertWannPropertyName As String = "GeaendertWann"
    Public Const GeaendertWerMaxLen As Integer = 50
    Public Const GeaendertWerPropertyName As String = "GeaendertWer"
    Public Const GeburtsortMaxLen As Integer = 100
    Public Const GeburtsortPropertyName As String = "Geburtsort"
    Public Const GeburtstagPropertyName As String = "Geburtstag"
    ''' <summary>
    ''' 34 is the longest IBAN the standard allows.
    ''' </summary>
    Public Const IBANMaxLen As Integer = 34
    Public Const IBANPropertyName As String = "IBAN"
    ''' <summary>
    ''' This name is raised by the DatumEintritt and DatumAustritt setters, not by a setter of its
    ''' own.
    ''' </summary>
    Public Const IstEingestelltPropertyName As String = "IstEingestellt"
    Public Const KirchensteuerPropertyName As String = "Kirchensteuer"
    Public Const KontonummerMaxLen As Integer = 15
    Public Const KontonummerPropertyName As String = "Kontonummer"
    Public Const KrankenkasseMaxLen As Integer = 100
    Public Const KrankenkassePropertyName As String = "Krankenkasse"
    Public Const KrankTagePropertyName As String = "KrankTage"
    Public Const LeistNrMaxLen As Integer = 20
    Public Const LeistNrPropertyName As String = "LeistNr"
    ''' <summary>
    ''' At 4 characters, an input such as "ABCDE" is stored as "ABCD".
    ''' </summary>
    Public Const LohnartZeitAppAbweichendMaxLen As Integer = 4
    Public Const LohnartZeitAppAbweichendPropertyName As String = "LohnartZeitAppAbweichend"
    ''' <summary>
    ''' 36 is the length of a GUID written with hyphens and without braces.
    ''' </summary>
    Public Const MitarbeiterGUIDMaxLen As Integer = 36
    Public Const MitarbeiterGUIDPropertyName As String = "MitarbeiterGUID"
    Public Const Mobil1MaxLen As Integer = 20
    Public Const Mobil1PropertyName As String = "Mobil1"
    Public Const Mobil2MaxLen As Integer = 20
    Public Const Mobil2PropertyName As String = "Mobil2"
    Public Const Name1MaxLen As Integer = 40
    Public Const Name1PropertyName As String = "Name1"
    Public Const Name2MaxLen As Integer = 40
    Public Const Name2PropertyName As String = "Name2"
    Public Const Name3MaxLen As Integer = 40
    Public Const Name3PropertyName As String = "Name3"
    Public Const Name4MaxLen As Integer = 40
    Public Const Name4PropertyName As String = "Name4"
    Public Const NationalitaetMaxLen As Integer = 50
    Public Const NationalitaetPropertyName As String = "Nationalitaet"
    ''' <summary>
    ''' This is the shortest limit in the class: an input of "ABCD" is stored as "ABC".
    ''' </summary>
    Public Const NKZMaxLen As Integer = 3
    Public Const NKZPropertyName As String = "NKZ"
    ''' <summary>
    ''' Neither note property has a MaxLen constant, which matches setters that keep the whole text.
    ''' </summary>
    Public Const NotizenAdressePropertyName As String = "NotizenAdresse"
    Public Const NotizenPersonPropertyName As String = "NotizenPerson"
    ''' <summary>
    ''' NummerMaxLen, ScanndyIDMaxLen, TomTomIDMaxLen and LohnartZeitAppAbweichendMaxLen are all 4.
    ''' Because the fields are Strings, leading zeros such as "0042" survive.
    ''' </summary>
    Public Const NummerMaxLen As Integer = 4
    Public Const NummerPropertyName As String = "Nummer"
    Public Const OrtMaxLen As Integer = 40
    Public Const OrtPropertyName As String = "Ort"
    Public Const PersonalnummerMaxLen As Integer = 10
    Public Const PersonalnummerPropertyName As String = "Personalnummer"
    ''' <summary>
    ''' PLZ1 and PLZ2 share the limit 5 and are Strings, so leading zeros are kept. A longer input
    ''' is cut, so "123456" becomes "12345".
    ''' </summary>
    Public Const PLZ1MaxLen As Integer = 5
    Public Const PLZ1PropertyName As String = "PLZ1"
    Public Const PLZ2MaxLen As Integer = 5
    Public Const PLZ2PropertyName As String = "PLZ2"
    Public Const PostfachMaxLen As Integer = 10
    Public Const PostfachPropertyName As String = "Postfach"
    ''' <summary>
    ''' RecordNr is an Integer with no matching MaxLen, and its setter accepts any Integer,
    ''' including 0 and negative values.
    ''' </summary>
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const RentenVersNrMaxLen As Integer = 50
    Public Const RentenVersNrPropertyName As String = "RentenVersNr"
    ''' <summary>
    ''' SBSFirmenNr is a String limited to 5 characters, while FirmenNr is an Integer. The class
    ''' keeps the two separately and converts neither into the other.
    ''' </summary>
    Public Const SBSFirmenNrMaxLen As Integer = 5
    Public Const SBSFirmenNrPropertyName As String = "SBSFirmenNr"
    Public Const ScanndyIDMaxLen As Integer = 4
    Public Const ScanndyIDPropertyName As String = "ScanndyID"
    ''' <summary>
    ''' Status has only this name constant; its range comes from the Byte type instead of a MaxLen.
    ''' </summary>
    Public Const StatusPropertyName As String = "Status"
    Public Const SteuerIdentNrMaxLen As Integer = 100
    Public Const SteuerIdentNrPropertyName As String = "SteuerIdentNr"
    Public Const SteuerklasseMaxLen As Integer = 10
    Public Const SteuerklassePropertyName As String = "Steuerklasse"
    Public Const StrasseMaxLen As Integer = 40
    Public Const StrassePropertyName As String = "Strasse"
    Public Const TelefaxMaxLen As Integer = 20
    Public Const TelefaxPropertyName As String = "Telefax"
    Public Const Telefon1MaxLen As Integer = 20
    Public Const Telefon1PropertyName As String = "Telefon1"
    Public Const Telefon2MaxLen As Integer = 20
    Public Const Telefon2PropertyName As String = "Telefon2"
    Public Const TomTomIDMaxLen As Integer = 4
    Public Const TomTomIDPropertyName As String = "TomTomID"
    ''' <summary>
    ''' The three leave values have only name constants, and no member of the class computes a
    ''' remainder from them.
    ''' </summary>
    Public Const UrlaubGenommenPropertyName As String = "UrlaubGenommen"
    Public Const UrlaubGesamtPropertyName As String = "UrlaubGesamt"
    Public Const UrlaubRestVorjahrPropertyName As String = "UrlaubRestVorjahr"
    ''' <summary>
    ''' VWL is cut to 150 characters; only BildPfad has a longer limit.
    ''' </summary>
    Public Const VWLMaxLen As Integer = 150
    Public Const VWLPropertyName As String = "VWL"

#End Region ' Constants

#Region "Fields"

    ''' <summary>
    ''' All string fields start as "" and the setters never store Nothing, so the string getters
    ''' never return Nothing.
    ''' </summary>
    Dim _AdressAnrede As String = ""

    ''' <summary>
    ''' Field initializers set the start values directly, so a new object sends no notification for
    ''' them. The first notification comes from the first setter call whose value differs.
    ''' </summary>
    Dim _AktivInPlanBZP As Boolean = False
    Dim _AktivInZeitApp As Boolean = False

    ''' <summary>
    ''' Date fields start as Nothing, which stands for "not set". IstEingestellt reads a missing
    ''' entry or exit date as open-ended.
    ''' </summary>
    Dim _AngelegtWann As Date?

    ''' <summary>
    ''' Because the field starts as "", assigning Nothing or "" to a new object is silent: both end
    ''' as "", which equals the start value.
    ''' </summary>
    Dim _AngelegtWer As String = ""
    ''' <summary>
    ''' Starts at 0, so setting AnzahlKinder to 0 on a new object raises nothing. Any other Integer,
    ''' including a negative one, is stored and announced.
    ''' </summary>
    Dim _AnzahlKinder As Integer = 0

    Dim _ArbeitszeitGruppenGuid As String = ""

    ''' <summary>
    ''' Starts at 0.0. Since 0.0 and -0.0 compare equal, assigning -0.0 leaves the field unchanged
    ''' and raises nothing.
    ''' </summary>
    Dim _ArbeitszeitWoche As Double = 0

    Dim _AuslastungPlaner As Integer = 0
    Dim _Bankleitzahl As String = ""
    Dim _BankName As String = ""
    Dim _BerufErlernt As String = ""
    Dim _BIC As String = ""

    Dim _BildArchivDMSGUID As String = ""

    '''' Pfad zur Bilddatei Mitarbeiter
    Dim _BildPfad As String = ""

    Dim _BriefAnsprech As String = ""
    Dim _BRZBetrieb As String = ""
    Dim _CardID As String = ""
    ''' <summary>
    ''' With no initializer this Date? starts as Nothing, so on a new object, with no entry date
    ''' either, IstEingestellt returns True.
    ''' </summary>
    Dim _DatumAustritt As Date?
    Dim _DatumEintritt As Date?
    Dim _eMail1 As String = "" 'Geschäftlich
    Dim _eMail2 As String = "" 'Privat
    Dim _ExportLohn As Boolean = False
    Dim _Familienstand As String = ""
    Dim _FirmenNr As Integer = 0
    Dim _Fuehrerschein As String = ""
    Dim _GeaendertWann As Date?
    Dim _GeaendertWer As String = ""
    Dim _Geburtsort As String = ""
    ''' <summary>
    ''' Starts as Nothing like the other dates, so a missing birthday is Nothing rather than a
    ''' default Date value.
    ''' </summary>
    Dim _Geburtstag As Date?
    Dim _IBAN As String = ""
    Dim _Kirchensteuer As Boolean = False
    Dim _Kontonummer As String = ""
    Dim _Krankenkasse As String = ""
    Dim _KrankTage As Double = 0
    Dim _LeistNr As String = ""
    Dim _LohnartZeitAppAbweichend As String = ""

    ''' <summary>
    ''' Starts as "". The class creates no key itself, so the value stays "" until a caller assigns
    ''' one.
    ''' </summary>
    Dim _MitarbeiterGUID As String = ""

    Dim _Mobil1 As String = "" 'Geschäftlich
    Dim _Mobil2 As String = "" 'Privat
    Dim _Name1 As String = ""
    Dim _Name2 As String = ""
    Dim _Name3 As String = ""
    Dim _Name4 As String = ""
    Dim _Nationalitaet As String = ""
    Dim _NKZ As String = ""
    Dim _NotizenAdresse As String = ""
    Dim _NotizenPerson As String = ""
    Dim _Nummer As String = ""
    Dim _Ort As String = ""
    '''' Personalnummer des Mitarbeiters
    Dim _Personalnummer As String = ""

    Dim _PLZ1 As String = ""
    Dim _PLZ2 As String = ""
    Dim _Postfach As String = ""
    ''' <summary>
    ''' Starts at 0, and only its setter changes it; nothing in the class numbers records on its
    ''' own.
    ''' </summary>
    Dim _RecordNr As Integer = 0
    Dim _RentenVersNr As String = ""
    ''' <summary>
    ''' Firmennummer der Mutterfirma (Testsystem 10000)
    ''' </summary>
    Dim _SBSFirmenNr As String = ""

    Dim _ScanndyID As String = ""

    ''' <summary>
    ''' Byte limits the status to 0 through 255.
    ''' </summary>
    Dim _Status As Byte = 0

    Dim _SteuerIdentNr As String = ""
    Dim _Steuerklasse As String = ""
    Dim _Strasse As String = ""
    Dim _Telefax As String = ""
    Dim _Telefon1 As String = ""
    Dim _Telefon2 As String = ""
    Dim _TomTomID As String = ""
    ''' <summary>
    ''' The three leave fields each start at 0.0 and are independent, so changing one notifies only
    ''' its own name.
    ''' </summary>
    Dim _UrlaubGenommen As Double = 0
    Dim _UrlaubGesamt As Double = 0
    Dim _UrlaubRestVorjahr As Double = 0
    Dim _VWL As String = ""

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Left does not trim, so with "Abc" stored, both " Abc" and "Abc " count as changes and are
    ''' stored with their spaces.
    ''' </summary>
    Public Property AdressAnrede() As String
        Get
            Return _AdressAnrede
        End Get
        Set(Value As String)
            ' Left keeps at most the given number of characters, returns a shorter string whole,
            ' and turns Nothing into "". Because the cut happens before the comparison, a too-long
            ' value whose first 25 characters equal the stored text raises no change.
            Value = Left(Value, AdressAnredeMaxLen)
            ' String.Equals compares ordinally and case-sensitively, so a change only in upper or
            ' lower case still counts as a change.
            If Not String.Equals(_AdressAnrede, Value) Then
                _AdressAnrede = Value
                ' The field is written before the notification, so a handler that reads
                ' AdressAnrede during the notification gets the new, already cut value.
                Me.OnPropertyChanged("AdressAnrede")
            End If
        End Set
    End Property

    ''' <summary>
    ''' With False stored, assigning False is silent, assigning True notifies once, and assigning
    ''' True again is silent.
    ''' </summary>
    Public Property AktivInPlanBZP() As Boolean
        Get
            Return _AktivInPlanBZP
        End Get
        Set(Value As Boolean)
            ' Boolean and numeric setters compare directly; the notification fires only on a real
            ' change.
            If Value <> _AktivInPlanBZP Then
                _AktivInPlanBZP = Value
                ' Every setter in the class uses the same order: write the field, then notify.
                Me.OnPropertyChanged("AktivInPlanBZP")

            End If
        End Set
    End Property

    Public Property AktivInZeitApp() As Boolean
        Get
            Return _AktivInZeitApp
        End Get
        Set(Value As Boolean)
            If Value <> _AktivInZeitApp Then
                _AktivInZeitApp = Value
                Me.OnPropertyChanged("AktivInZeitApp")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: a stored day at 00:00 and the same day at 12:00 are not equal, so this assignment
    ''' notifies. Assigning the 12:00 value again compares True and stays silent.
    ''' </summary>
    Public Property AngelegtWann() As Date?
        Get
            Return _AngelegtWann
        End Get
        Set(Value As Date?)
            ' With a Nothing on either side the nullable comparison yields Nothing,
            ' GetValueOrDefault turns that into False, and the setter goes ahead. So a move
            ' between Nothing and a date is detected, but assigning Nothing over Nothing also
            ' raises the event every time. Dates compare including the time of day.
            If Not (Value = _AngelegtWann).GetValueOrDefault() Then
                _AngelegtWann = Value
                ' Nothing is kept as Nothing rather than replaced with a default date, so readers
                ' have to check HasValue.
                Me.OnPropertyChanged("AngelegtWann")
            End If
        End Set
    End Property

    Public Property AngelegtWer() As String
        Get
            Return _AngelegtWer
        End Get
        Set(Value As String)
            ' 50 is the same limit as AngelegtWerMaxLen; both have to be changed together.
            Value = Left(Value, 50)
            ' Example: a 60-character value keeps its first 50. A later 55-character value with
            ' the same first 50 characters then compares equal and changes nothing.
            If Not String.Equals(_AngelegtWer, Value) Then
                _AngelegtWer = Value
                Me.OnPropertyChanged("AngelegtWer")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted as given; the class enforces no range.
    ''' </summary>
    Public Property AnzahlKinder() As Integer
        Get
            Return _AnzahlKinder
        End Get
        Set(Value As Integer)
            ' Integer comparison is exact, so 2 over 2 is silent and 3 over 2 notifies once.
            If Value <> _AnzahlKinder Then
                _AnzahlKinder = Value
                Me.OnPropertyChanged("AnzahlKinder")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text is taken as given: the setter does not check that it is a well-formed GUID, only
    ''' limits its length.
    ''' </summary>
    Public Property ArbeitszeitGruppenGuid() As String
        Get
            Return _ArbeitszeitGruppenGuid
        End Get
        Set(Value As String)
            ' This setter reads ArbeitszeitGruppenGuidMaxLen, so changing that constant changes
            ' the cut here directly. Setters that write the number themselves do not follow a
            ' change to their constant.
            Value = Left(Value, ArbeitszeitGruppenGuidMaxLen)
            If Not String.Equals(_ArbeitszeitGruppenGuid, Value) Then
                _ArbeitszeitGruppenGuid = Value
                Me.OnPropertyChanged("ArbeitszeitGruppenGuid")
            End If
        End Set
    End Property

    Public Property ArbeitszeitWoche() As Double
        Get
            Return _ArbeitszeitWoche
        End Get
        Set(Value As Double)
            ' Doubles compare exactly, so a value that differs only by a rounding error in the
            ' last digit still counts as a change.
            If Value <> _ArbeitszeitWoche Then
                ' Under IEEE arithmetic NaN is unequal to everything, itself included, so <> is
                ' True and assigning NaN over a stored NaN notifies every time.
                _ArbeitszeitWoche = Value
                Me.OnPropertyChanged("ArbeitszeitWoche")
            End If
        End Set
    End Property

    Public Property AuslastungPlaner() As Integer
        Get
            Return _AuslastungPlaner
        End Get
        Set(Value As Integer)
            If Value <> _AuslastungPlaner Then
                _AuslastungPlaner = Value
                Me.OnPropertyChanged("AuslastungPlaner")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, so a value such as "012" keeps its leading zero, and spaces count toward the
    ''' 15 characters.
    ''' </summary>
    Public Property Bankleitzahl() As String
        Get
            Return _Bankleitzahl
        End Get
        Set(Value As String)
            ' 15 is the same limit as BankleitzahlMaxLen; keep both in step.
            Value = Left(Value, 15)
            If Not String.Equals(_Bankleitzahl, Value) Then
                _Bankleitzahl = Value
                Me.OnPropertyChanged("Bankleitzahl")
            End If
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return _BankName
        End Get
        Set(Value As String)
            ' Same limit as BankNameMaxLen.
            Value = Left(Value, 50)
            If Not String.Equals(_BankName, Value) Then
                _BankName = Value
                Me.OnPropertyChanged("BankName")
            End If
        End Set
    End Property

    Public Property BerufErlernt() As String
        Get
            Return _BerufErlernt
        End Get
        Set(Value As String)
            ' Same limit as BerufErlerntMaxLen.
            Value = Left(Value, 100)
            If Not String.Equals(_BerufErlernt, Value) Then
                _BerufErlernt = Value
                Me.OnPropertyChanged("BerufErlernt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as given: the setter neither converts to upper case nor checks the characters, so
    ''' "abcd" and "ABCD" are different values.
    ''' </summary>
    Public Property BIC() As String
        Get
            Return _BIC
        End Get
        Set(Value As String)
            ' Example: an 8-character or 11-character value is kept whole, while "ABCDEFGHIJKL"
            ' (12 characters) is stored as "ABCDEFGHIJK".
            Value = Left(Value, BICMaxLen)
            If Not String.Equals(_BIC, Value) Then
                _BIC = Value
                Me.OnPropertyChanged("BIC")
            End If
        End Set
    End Property

    Public Property BildArchivDMSGUID() As String
        Get
            Return _BildArchivDMSGUID
        End Get
        Set(Value As String)
            ' Same limit as BildArchivDMSGUIDMaxLen.
            Value = Left(Value, 40)
            If Not String.Equals(_BildArchivDMSGUID, Value) Then
                _BildArchivDMSGUID = Value
                Me.OnPropertyChanged("BildArchivDMSGUID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the text is stored; the setter does not check that the file exists or that the path is
    ''' well formed.
    ''' </summary>
    Public Property BildPfad() As String
        Get
            Return _BildPfad
        End Get
        Set(Value As String)
            Value = Left(Value, BildPfadMaxLen)
            If Not String.Equals(_BildPfad, Value) Then
                _BildPfad = Value
                Me.OnPropertyChanged("BildPfad")
            End If
        End Set
    End Property

    Public Property BriefAnsprech() As String
        Get
            Return _BriefAnsprech
        End Get
        Set(Value As String)
            ' Same limit as BriefAnsprechMaxLen.
            Value = Left(Value, 50)
            If Not String.Equals(_BriefAnsprech, Value) Then
                _BriefAnsprech = Value
                Me.OnPropertyChanged("BriefAnsprech")
            End If
        End Set
    End Property

    Public Property BRZBetrieb() As String
        Get
            Return _BRZBetrieb
        End Get
        Set(Value As String)
            ' Same limit as BRZBetriebMaxLen.
            Value = Left(Value, 6)
            If Not String.Equals(_BRZBetrieb, Value) Then
                _BRZBetrieb = Value
                Me.OnPropertyChanged("BRZBetrieb")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: "1234567890123" has 13 characters and is stored as "123456789012". If that is
    ''' already the stored value, the assignment is silent.
    ''' </summary>
    Public Property CardID() As String
        Get
            Return _CardID
        End Get
        Set(Value As String)
            Value = Left(Value, CardIDMaxLen)
            If Not String.Equals(_CardID, Value) Then
                _CardID = Value
                Me.OnPropertyChanged("CardID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing means there is no exit date, and IstEingestellt reads that as employment without an
    ''' end.
    ''' </summary>
    Public Property DatumAustritt() As Date?
        Get
            Return _DatumAustritt
        End Get
        Set(Value As Date?)
            ' The same nullable comparison as in AngelegtWann applies here.
            If Not (Value = _DatumAustritt).GetValueOrDefault() Then
                _DatumAustritt = Value
                ' DatumAustritt is notified first and IstEingestellt second. A handler for the
                ' first name therefore already reads the new IstEingestellt, because that getter
                ' computes from the stored dates.
                Me.OnPropertyChanged("DatumAustritt")
                ' IstEingestellt has no setter of its own; without this line bound views would
                ' keep showing the old employment state after the exit date changes.
                Me.OnPropertyChanged("IstEingestellt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Entry and exit dates are set independently, and no order between them is checked. With the
    ''' entry later than the exit, IstEingestellt returns False on every day, because no day can lie
    ''' in both ranges.
    ''' </summary>
    Public Property DatumEintritt() As Date?
        Get
            Return _DatumEintritt
        End Get
        Set(Value As Date?)
            ' Both notifications below sit inside this If, so an assignment that changes nothing
            ' also skips the IstEingestellt notification.
            If Not (Value = _DatumEintritt).GetValueOrDefault() Then
                _DatumEintritt = Value
                Me.OnPropertyChanged("DatumEintritt")
                ' Same reason as in DatumAustritt: the entry date feeds IstEingestellt.
                Me.OnPropertyChanged("IstEingestellt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any text up to 100 characters is accepted; no address format is checked.
    ''' </summary>
    Public Property eMail1() As String
        Get
            Return _eMail1
        End Get
        Set(Value As String)
            ' Same limit as eMail1MaxLen.
            Value = Left(Value, 100)
            If Not String.Equals(_eMail1, Value) Then
                _eMail1 = Value
                Me.OnPropertyChanged("eMail1")
            End If
        End Set
    End Property

    Public Property eMail2() As String
        Get
            Return _eMail2
        End Get
        Set(Value As String)
            ' Same limit as eMail2MaxLen.
            Value = Left(Value, 100)
            If Not String.Equals(_eMail2, Value) Then
                _eMail2 = Value
                Me.OnPropertyChanged("eMail2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Without an access modifier a class property is Public in Visual Basic, the same as its
    ''' neighbours.
    ''' </summary>
    Property ExportLohn() As Boolean
        Get
            ' The getter returns only the field, and no other property changes along with it.
            Return _ExportLohn
        End Get
        Set(Value As Boolean)
            If Value <> _ExportLohn Then
                _ExportLohn = Value
                Me.OnPropertyChanged("ExportLohn")
            End If
        End Set
    End Property

    Public Property Familienstand() As String
        Get
            Return _Familienstand
        End Get
        Set(Value As String)
            ' Stored as free text of up to 50 characters; the class offers no fixed set of allowed
            ' values.
            Value = Left(Value, FamilienstandMaxLen)
            If Not String.Equals(_Familienstand, Value) Then
                _Familienstand = Value
                Me.OnPropertyChanged("Familienstand")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Integer, including 0 and negative numbers, is stored as given.
    ''' </summary>
    Public Property FirmenNr() As Integer
        Get
            Return _FirmenNr
        End Get
        Set(Value As Integer)
            If Value <> _FirmenNr Then
                _FirmenNr = Value
                Me.OnPropertyChanged("FirmenNr")
            End If
        End Set
    End Property

    Public Property Fuehrerschein() As String
        Get
            Return _Fuehrerschein
        End Get
        Set(Value As String)
            Value = Left(Value, FuehrerscheinMaxLen)
            If Not String.Equals(_Fuehrerschein, Value) Then
                _Fuehrerschein = Value
                Me.OnPropertyChanged("Fuehrerschein")
            End If
        End Set
    End Property

    ''' <summary>
    ''' No other setter writes this date or GeaendertWer when a property changes; only this setter
    ''' and its own assignments change it.
    ''' </summary>
    Public Property GeaendertWann() As Date?
        Get
            Return _GeaendertWann
        End Get
        Set(Value As Date?)
            If Not (Value = _GeaendertWann).GetValueOrDefault() Then
                _GeaendertWann = Value
                Me.OnPropertyChanged("GeaendertWann")
            End If
        End Set
    End Property

    Public Property GeaendertWer() As String
        Get
            Return _GeaendertWer
        End Get
        Set(Value As String)
            ' Same limit as GeaendertWerMaxLen.
            Value = Left(Value, 50)
            If Not String.Equals(_GeaendertWer, Value) Then
                _GeaendertWer = Value
                Me.OnPropertyChanged("GeaendertWer")
            End If
        End Set
    End Property

    Public Property Geburtsort() As String
        Get
            Return _Geburtsort
        End Get
        Set(Value As String)
            ' Same limit as GeburtsortMaxLen.
            Value = Left(Value, 100)
            If Not String.Equals(_Geburtsort, Value) Then
                _Geburtsort = Value
                Me.OnPropertyChanged("Geburtsort")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable like the other dates, and a stored time part counts in the comparison, so the same
    ''' day with a different time notifies.
    ''' </summary>
    Public Property Geburtstag() As Date?
        Get
            Return _Geburtstag
        End Get
        Set(Value As Date?)
            If Not (Value = _Geburtstag).GetValueOrDefault() Then
                _Geburtstag = Value
                Me.OnPropertyChanged("Geburtstag")
            End If
        End Set
    End Property

    Public Property IBAN() As String
        Get
            Return _IBAN
        End Get
        Set(Value As String)
            ' Spaces count toward the 34 characters, so a value written in groups with spaces can
            ' lose its tail to the cut.
            Value = Left(Value, IBANMaxLen)
            If Not String.Equals(_IBAN, Value) Then
                _IBAN = Value
                Me.OnPropertyChanged("IBAN")
            End If
        End Set
    End Property

    ''' <summary>
    ''' True while today lies within the entry and exit dates, both days included; a missing date
    ''' leaves that side open. It is computed on every read. Nothing raises a change for it when the
    ''' calendar day turns, only when one of the two dates is set.
    ''' </summary>
    Public ReadOnly Property IstEingestellt As Boolean
        Get
            ' An entry date of today counts as employed, but one of tomorrow does not. Date.Today
            ' has no time part, so an entry stored as today at 08:00 is later than Today and gives
            ' False for that whole day.
            If Not DatumEintritt.HasValue OrElse DatumEintritt.Value <= Date.Today Then
                ' An exit date of today still counts as employed; from the next day on the result
                ' is False. With no exit date the employment continues without end.
                If Not DatumAustritt.HasValue OrElse DatumAustritt.Value >= Date.Today Then
                    ' Example: an entry date of yesterday with no exit date reaches this line, and
                    ' so does an unset entry date with an exit date of today.
                    Return True
                End If
            End If
            ' Reached when the entry is later than today at 00:00 or the exit is earlier than it.
            ' Example: an exit of yesterday at 23:59 gives False today.
            Return False
        End Get
    End Property

    Public Property Kirchensteuer() As Boolean
        Get
            Return _Kirchensteuer
        End Get
        Set(Value As Boolean)
            If Value <> _Kirchensteuer Then
                _Kirchensteuer = Value
                Me.OnPropertyChanged("Kirchensteuer")
            End If
        End Set
    End Property

    Public Property Kontonummer() As String
        Get
            Return _Kontonummer
        End Get
        Set(Value As String)
            ' Same limit as KontonummerMaxLen.
            Value = Left(Value, 15)
            If Not String.Equals(_Kontonummer, Value) Then
                _Kontonummer = Value
                Me.OnPropertyChanged("Kontonummer")
            End If
        End Set
    End Property

    Public Property Krankenkasse() As String
        Get
            Return _Krankenkasse
        End Get
        Set(Value As String)
            Value = Left(Value, KrankenkasseMaxLen)
            If Not String.Equals(_Krankenkasse, Value) Then
                _Krankenkasse = Value
                Me.OnPropertyChanged("Krankenkasse")
            End If
        End Set
    End Property

    Public Property KrankTage() As Double
        Get
            Return _KrankTage
        End Get
        Set(Value As Double)
            ' The same exact Double comparison as ArbeitszeitWoche: 1.5 over 1.5 is silent, and 2
            ' over 1.5 notifies once.
            If Value <> _KrankTage Then
                _KrankTage = Value
                Me.OnPropertyChanged("KrankTage")
            End If
        End Set
    End Property

    Public Property LeistNr() As String
        Get
            Return _LeistNr
        End Get
        Set(Value As String)
            ' Same limit as LeistNrMaxLen.
            Value = Left(Value, 20)
            If Not String.Equals(_LeistNr, Value) Then
                _LeistNr = Value
                Me.OnPropertyChanged("LeistNr")
            End If
        End Set
    End Property

    Public Property LohnartZeitAppAbweichend() As String
        Get
            Return _LohnartZeitAppAbweichend
        End Get
        Set(Value As String)
            Value = Left(Value, LohnartZeitAppAbweichendMaxLen)
            If Not String.Equals(_LohnartZeitAppAbweichend, Value) Then
                _LohnartZeitAppAbweichend = Value
                Me.OnPropertyChanged("LohnartZeitAppAbweichend")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The key is only cut, never generated or validated, and "" is an allowed stored value.
    ''' </summary>
    Public Property MitarbeiterGUID() As String
        Get
            Return _MitarbeiterGUID
        End Get
        Set(Value As String)
            ' Example: a 36-character key is kept whole. The same key in braces has 38 characters,
            ' so only "{" and the first 35 characters after it are kept.
            Value = Left(Value, MitarbeiterGUIDMaxLen)
            If Not String.Equals(_MitarbeiterGUID, Value) Then
                _MitarbeiterGUID = Value
                Me.OnPropertyChanged("MitarbeiterGUID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mobil1 and Mobil2 share the limit 20 with the phone and fax numbers. The number is stored as
    ''' typed, so "+" signs, spaces and slashes count toward the 20.
    ''' </summary>
    Public Property Mobil1() As String
        Get
            Return _Mobil1
        End Get
        Set(Value As String)
            Value = Left(Value, Mobil1MaxLen)
            If Not String.Equals(_Mobil1, Value) Then
                _Mobil1 = Value
                Me.OnPropertyChanged("Mobil1")
            End If
        End Set
    End Property

    Public Property Mobil2() As String
        Get
            Return _Mobil2
        End Get
        Set(Value As String)
            Value = Left(Value, Mobil2MaxLen)
            If Not String.Equals(_Mobil2, Value) Then
                _Mobil2 = Value
                Me.OnPropertyChanged("Mobil2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name1 to Name4 each hold up to 40 characters independently; nothing here combines them into
    ''' one text.
    ''' </summary>
    Public Property Name1() As String
        Get
            Return _Name1
        End Get
        Set(Value As String)
            Value = Left(Value, Name1MaxLen)
            If Not String.Equals(_Name1, Value) Then
                _Name1 = Value
                Me.OnPropertyChanged("Name1")
            End If
        End Set
    End Property

    Public Property Name2() As String
        Get
            Return _Name2
        End Get
        Set(Value As String)
            Value = Left(Value, Name2MaxLen)
            If Not String.Equals(_Name2, Value) Then
                _Name2 = Value
                Me.OnPropertyChanged("Name2")
            End If
        End Set
    End Property

    Public Property Name3() As String
        Get
            Return _Name3
        End Get
        Set(Value As String)
            Value = Left(Value, Name3MaxLen)
            If Not String.Equals(_Name3, Value) Then
                _Name3 = Value
                Me.OnPropertyChanged("Name3")
            End If
        End Set
    End Property

    Public Property Name4() As String
        Get
            Return _Name4
        End Get
        Set(Value As String)
            Value = Left(Value, Name4MaxLen)
            If Not String.Equals(_Name4, Value) Then
                _Name4 = Value
                Me.OnPropertyChanged("Name4")
            End If
        End Set
    End Property

    Public Property Nationalitaet() As String
        Get
            Return _Nationalitaet
        End Get
        Set(Value As String)
            Value = Left(Value, NationalitaetMaxLen)
            If Not String.Equals(_Nationalitaet, Value) Then
                _Nationalitaet = Value
                Me.OnPropertyChanged("Nationalitaet")
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty string and Nothing both end as "", so clearing the value on a new object is silent.
    ''' </summary>
    Public Property NKZ() As String
        Get
            Return _NKZ
        End Get
        Set(Value As String)
            Value = Left(Value, NKZMaxLen)
            If Not String.Equals(_NKZ, Value) Then
                _NKZ = Value
                Me.OnPropertyChanged("NKZ")
            End If
        End Set
    End Property

    ''' <summary>
    ''' änderung von Notizen kann in der Ansicht ein blinken / farblich ändern auslösen
    ''' </summary>
    Public Property NotizenAdresse() As String
        Get
            ' The getter returns the stored text unchanged, whatever its length.
            Return _NotizenAdresse
        End Get
        Set(Value As String)

            ' The notes have no length limit; only Nothing is turned into "", so the field never
            ' holds Nothing and a change from Nothing to "" raises nothing.
            Value = If(Value, "")

            ' Because the whole text is compared, two long notes that differ only after their
            ' thousandth character still count as different and notify.
            If Not String.Equals(_NotizenAdresse, Value) Then
                _NotizenAdresse = Value
                Me.OnPropertyChanged("NotizenAdresse")
            End If
        End Set
    End Property

    ''' <summary>
    ''' änderung von Notizen kann in der Ansicht ein blinken / farblich ändern auslösen
    ''' </summary>
    Public Property NotizenPerson() As String
        Get
            Return _NotizenPerson
        End Get
        Set(Value As String)

            ' Same rule as NotizenAdresse: no cut, Nothing is stored as "".
            Value = If(Value, "")

            ' Example: with "" stored, assigning Nothing or "" is silent, while assigning " "
            ' notifies because the space is kept.
            If Not String.Equals(_NotizenPerson, Value) Then
                _NotizenPerson = Value
                Me.OnPropertyChanged("NotizenPerson")
            End If
        End Set
    End Property

    Public Property Nummer() As String
        Get
            Return _Nummer
        End Get
        Set(Value As String)
            ' Example: "12345" is stored as "1234". Assigning "12349" afterwards also cuts to
            ' "1234", compares equal and raises nothing.
            Value = Left(Value, NummerMaxLen)
            If Not String.Equals(_Nummer, Value) Then
                _Nummer = Value
                Me.OnPropertyChanged("Nummer")
            End If
        End Set
    End Property

    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(Value As String)
            ' Same limit as OrtMaxLen.
            Value = Left(Value, 40)
            If Not String.Equals(_Ort, Value) Then
                _Ort = Value
                Me.OnPropertyChanged("Ort")
            End If
        End Set
    End Property

    Public Property Personalnummer() As String
        Get
            Return _Personalnummer
        End Get
        Set(Value As String)
            Value = Left(Value, PersonalnummerMaxLen)
            If Not String.Equals(_Personalnummer, Value) Then
                _Personalnummer = Value
                Me.OnPropertyChanged("Personalnummer")
            End If
        End Set
    End Property

    Public Property PLZ1() As String
        Get
            Return _PLZ1
        End Get
        Set(Value As String)
            ' Same limit as PLZ1MaxLen.
            Value = Left(Value, 5)
            If Not String.Equals(_PLZ1, Value) Then
                _PLZ1 = Value
                Me.OnPropertyChanged("PLZ1")
            End If
        End Set
    End Property

    Public Property PLZ2() As String
        Get
            Return _PLZ2
        End Get
        Set(Value As String)
            ' Same limit as PLZ2MaxLen.
            Value = Left(Value, 5)
            If Not String.Equals(_PLZ2, Value) Then
                _PLZ2 = Value
                Me.OnPropertyChanged("PLZ2")
            End If
        End Set
    End Property

    Public Property Postfach() As String
        Get
            Return _Postfach
        End Get
        Set(Value As String)
            ' Same limit as PostfachMaxLen.
            Value = Left(Value, 10)
            If Not String.Equals(_Postfach, Value) Then
                _Postfach = Value
                Me.OnPropertyChanged("Postfach")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted; the class neither assigns this number nor makes it unique.
    ''' </summary>
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(Value As Integer)
            If Value <> _RecordNr Then
                _RecordNr = Value
                Me.OnPropertyChanged("RecordNr")
            End If
        End Set
    End Property

    Public Property RentenVersNr() As String
        Get
            Return _RentenVersNr
        End Get
        Set(Value As String)
            ' This setter reads RentenVersNrMaxLen, so values longer than 50 characters keep only
            ' their first 50.
            Value = Left(Value, RentenVersNrMaxLen)
            If Not String.Equals(_RentenVersNr, Value) Then
                _RentenVersNr = Value
                Me.OnPropertyChanged("RentenVersNr")
            End If
        End Set
    End Property

    Public Property SBSFirmenNr() As String
        Get
            Return _SBSFirmenNr
        End Get
        Set(Value As String)
            ' Same limit as SBSFirmenNrMaxLen. The test number 10000 in the field comment already
            ' uses all five characters.
            Value = Left(Value, 5)
            ' Example: "100001" has six characters and is stored as "10000".
            If Not String.Equals(_SBSFirmenNr, Value) Then
                _SBSFirmenNr = Value
                Me.OnPropertyChanged("SBSFirmenNr")
            End If
        End Set
    End Property

    Public Property ScanndyID() As String
        Get
            Return _ScanndyID
        End Get
        Set(Value As String)
            ' Same limit as ScanndyIDMaxLen.
            Value = Left(Value, 4)
            If Not String.Equals(_ScanndyID, Value) Then
                _ScanndyID = Value
                Me.OnPropertyChanged("ScanndyID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte is unsigned, so a caller holding an Integer must convert it explicitly. CByte throws an
    ''' OverflowException for 256 or -1 instead of wrapping.
    ''' </summary>
    Public Property Status() As Byte
        Get
            Return _Status
        End Get
        Set(Value As Byte)
            ' Byte comparison is exact, so 0 over 0 is silent and 1 over 0 notifies once.
            If Value <> _Status Then
                _Status = Value
                Me.OnPropertyChanged("Status")
            End If
        End Set
    End Property

    Public Property SteuerIdentNr() As String
        Get
            Return _SteuerIdentNr
        End Get
        Set(Value As String)
            ' Same limit as SteuerIdentNrMaxLen.
            Value = Left(Value, 100)
            If Not String.Equals(_SteuerIdentNr, Value) Then
                _SteuerIdentNr = Value
                Me.OnPropertyChanged("SteuerIdentNr")
            End If
        End Set
    End Property

    Public Property Steuerklasse() As String
        Get
            Return _Steuerklasse
        End Get
        Set(Value As String)
            ' Same limit as SteuerklasseMaxLen.
            Value = Left(Value, 10)
            ' Stored and compared as text, so "1" and "01" are different values.
            If Not String.Equals(_Steuerklasse, Value) Then
                _Steuerklasse = Value
                Me.OnPropertyChanged("Steuerklasse")
            End If
        End Set
    End Property

    Public Property Strasse() As String
        Get
            Return _Strasse
        End Get
        Set(Value As String)
            ' Same limit as StrasseMaxLen.
            Value = Left(Value, 40)
            If Not String.Equals(_Strasse, Value) Then
                _Strasse = Value
                Me.OnPropertyChanged("Strasse")
            End If
        End Set
    End Property

    Public Property Telefax() As String
        Get
            Return _Telefax
        End Get
        Set(Value As String)
            ' Same limit as TelefaxMaxLen.
            Value = Left(Value, 20)
            If Not String.Equals(_Telefax, Value) Then
                _Telefax = Value
                Me.OnPropertyChanged("Telefax")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Telefon1 and Telefon2 are separate fields, and changing one notifies only its own name.
    ''' </summary>
    Public Property Telefon1() As String
        Get
            Return _Telefon1
        End Get
        Set(Value As String)
            ' Same limit as Telefon1MaxLen.
            Value = Left(Value, 20)
            If Not String.Equals(_Telefon1, Value) Then
                _Telefon1 = Value
                Me.OnPropertyChanged("Telefon1")
            End If
        End Set
    End Property

    Public Property Telefon2() As String
        Get
            Return _Telefon2
        End Get
        Set(Value As String)
            ' Same limit as Telefon2MaxLen.
            Value = Left(Value, 20)
            If Not String.Equals(_Telefon2, Value) Then
                _Telefon2 = Value
                Me.OnPropertyChanged("Telefon2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' At most four characters are kept, as with Nummer and ScanndyID.
    ''' </summary>
    Public Property TomTomID() As String
        Get
            Return _TomTomID
        End Get
        Set(Value As String)
            Value = Left(Value, TomTomIDMaxLen)
            If Not String.Equals(_TomTomID, Value) Then
                _TomTomID = Value
                Me.OnPropertyChanged("TomTomID")
            End If
        End Set
    End Property

    Public Property UrlaubGenommen() As Double
        Get
            Return _UrlaubGenommen
        End Get
        Set(Value As Double)
            ' The leave values are Doubles, so half days such as 0.5 can be held; they compare
            ' exactly, like ArbeitszeitWoche.
            If Value <> _UrlaubGenommen Then
                _UrlaubGenommen = Value
                Me.OnPropertyChanged("UrlaubGenommen")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The class keeps no relation between UrlaubGesamt, UrlaubGenommen and UrlaubRestVorjahr. Each
    ''' setter notifies only its own name, so a view that shows a value derived from them has to
    ''' listen to all three.
    ''' </summary>
    Public Property UrlaubGesamt() As Double
        Get
            Return _UrlaubGesamt
        End Get
        Set(Value As Double)
            If Value <> _UrlaubGesamt Then
                _UrlaubGesamt = Value
                Me.OnPropertyChanged("UrlaubGesamt")
            End If
        End Set
    End Property

    Public Property UrlaubRestVorjahr() As Double
        Get
            Return _UrlaubRestVorjahr
        End Get
        Set(Value As Double)
            ' Example: 2.5 over 2.5 is silent, and 2.5 over 2.0 notifies once.
            If Value <> _UrlaubRestVorjahr Then
                _UrlaubRestVorjahr = Value
                Me.OnPropertyChanged("UrlaubRestVorjahr")
            End If
        End Set
    End Property

    Public Property VWL() As String
        Get
            Return _VWL
        End Get
        Set(Value As String)
            ' Example: a 151-character text keeps its first 150 characters.
            Value = Left(Value, VWLMaxLen)
            If Not String.Equals(_VWL, Value) Then
                _VWL = Value
                ' As in every setter, this call is the last step and happens only after the field
                ' holds the new value.
                Me.OnPropertyChanged("VWL")
            End If
        End Set
    End Property
#End Region ' Properties
End Class

End Namespace
