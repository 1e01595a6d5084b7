' Holds one address record as a change-notifying entity and derives from it a postal address
' block, a letter salutation, the effective postcode, a one-letter group code and a document
' subfolder path. Each string setter cuts its value to the matching MaxLen constant, returns early
' when the cut value equals the stored one, and otherwise stores it and calls OnPropertyChanged
' for its own name and for each derived property that reads it. The derived properties keep no
' fields and are recomputed on every read, so those extra notifications are the only signal a
' listener gets that they changed. Shared helpers convert between the group enum, its letter and
' its folder name, and build the address text and salutation from plain parameters, independent of
' any instance.
Imports Common.Classes
Imports Common.Data


Namespace Common.Data.Entities
''' <summary>
''' OnPropertyChanged comes from PropertyChangedBase, and every setter passes it one of the name
''' constants below rather than a literal, so renaming a property means renaming its constant too,
''' or the notification names a property that no longer exists.
''' </summary>
Public Class Adresse : Inherits PropertyChangedBase

    ''' <summary>
    ''' Each MaxLen constant is the number of characters its setter keeps via Left; longer input is
    ''' cut without an error, e.g. a 30-character AdressAnrede is stored as its first 25 characters.
    ''' </summary>
    Public Const AdressAnredeMaxLen = 25
    ''' <summary>
    ''' PropertyName constants feed OnPropertyChanged; the read-only derived properties (Anschrift,
    ''' BriefAnredezeile, AdressKuerzel, DokuPathSubDir, PLZ, StraßeOderPostfach,
    ''' Name1VornameVorNachname) have a name constant but no MaxLen, since nothing is stored for
    ''' them.
    ''' </summary>
    Public Const AdressAnredePropertyName = "AdressAnrede"
    Public Const AdressgruppePropertyName = "Adressgruppe"
    Public Const AdressKuerzelPropertyName = "AdressKuerzel"
    Public Const AngelegtWannMaxLen = 10
    Public Const AngelegtWannPropertyName = "AngelegtWann"
    Public Const AngelegtWerMaxLen = 50
    Public Const AngelegtWerPropertyName = "AngelegtWer"
    Public Const AnschriftPropertyName = "Anschrift"
    Public Const AnzahlBaustellenPropertyName = "AnzahlBaustellen"
    Public Const BrancheMaxLen = 20
    Public Const BranchePropertyName = "Branche"
    Public Const BriefAnredezeilePropertyName = "BriefAnredezeile"
    Public Const BriefAnsprechMaxLen = 50
    Public Const BriefAnsprechPropertyName = "BriefAnsprech"
    Public Const DatanormKZMaxLen = 5
    Public Const DatanormKZPropertyName = "DatanormKZ"
    Public Const DokuPathSubDirPropertyName = "DokuPathSubDir"
    Public Const EigenKundenNrMaxLen = 10
    Public Const EigenKundenNrPropertyName = "EigenKundenNr"
    Public Const eMailMaxLen = 100
    Public Const eMailPropertyName = "eMail"
    Public Const GeändertWannMaxLen = 10
    Public Const GeändertWannPropertyName = "GeändertWann"
    Public Const GeändertWerMaxLen = 50
    Public Const GeändertWerPropertyName = "GeändertWer"
    Public Const HomepageMaxLen = 100
    Public Const HomepagePropertyName = "Homepage"
    Public Const KundenNrMaxLen = 7
    Public Const KundenNrPropertyName = "KundenNr"
    ''' <summary>
    ''' One-letter group codes; GetAdressgruppe and GetAdressKuerzel match and return the same
    ''' letters as literals instead of reading these constants, so changing a constant here does not
    ''' change those functions.
    ''' </summary>
    Public Const KZLARCHI = "A"
    Public Const KZLINTER = "I"
    Public Const KZLKUNDE = "K"
    Public Const KZLLIEFE = "L"
    Public Const KZLMANUE = "M"
    Public Const KZLSONST = "S"
    Public Const Mobil1MaxLen = 20
    Public Const Mobil1PropertyName = "Mobil1"
    Public Const Mobil2MaxLen = 20
    Public Const Mobil2PropertyName = "Mobil2"
    Public Const Name1MaxLen = 40
    Public Const Name1PropertyName = "Name1"
    Public Const Name1VornameVorNachnamePropertyName = "Name1VornameVorNachname"
    Public Const Name2MaxLen = 40
    Public Const Name2PropertyName = "Name2"
    Public Const Name3MaxLen = 40
    Public Const Name3PropertyName = "Name3"
    Public Const Name4MaxLen = 40
    Public Const Name4PropertyName = "Name4"
    Public Const NKZMaxLen = 3
    Public Const NKZPropertyName = "NKZ"
    Public Const NotizenPropertyName = "Notizen"
    Public Const OrtMaxLen = 40
    Public Const OrtPropertyName = "Ort"
    Public Const PLZ1MaxLen = 5
    Public Const PLZ1PropertyName = "PLZ1"
    Public Const PLZ2MaxLen = 5
    Public Const PLZ2PropertyName = "PLZ2"
    Public Const PLZPropertyName = "PLZ"
    Public Const PostfachMaxLen = 10
    Public Const PostfachPropertyName = "Postfach"
    Public Const RecordNrPropertyName = "RecordNr"
    Public Const SAPKundenNrMaxLen = 15
    Public Const SAPKundenNrPropertyName = "SAPKundenNr"
    Public Const StadtteilMaxLen = 40
    Public Const StadtteilPropertyName = "Stadtteil"
    Public Const StraßeMaxLen = 40
    Public Const StraßeOderPostfachPropertyName = "StraßeOderPostfach"
    Public Const StraßePropertyName = "Straße"
    Public Const TelefaxMaxLen = 20
    Public Const TelefaxPropertyName = "Telefax"
    Public Const Telefon1MaxLen = 20
    Public Const Telefon1PropertyName = "Telefon1"
    Public Const Telefon2MaxLen = 20
    Public Const Telefon2PropertyName = "Telefon2"
    Public Const UStIDMaxLen = 20
    Public Const UStIDPropertyName = "UStID"

    ''' <summary>
    ''' Every string field starts as an empty string and the setters store only results of Left or
    ''' of concatenation with an empty string, so the getters return an empty string rather than
    ''' Nothing.
    ''' </summary>
    Private _AdressAnrede As String = ""
    ''' <summary>
    ''' Has no initializer, so the group holds the enum's default value until the setter is called.
    ''' </summary>
    Private _Adressgruppe As EnumAdressgruppe
    Private _AngelegtWann As String = ""
    Private _AngelegtWer As String = ""
    Private _AnzahlBaustellen As Integer = 0
    Private _Branche As String = ""
    Private _BriefAnsprech As String = ""
    Private _DatanormKZ As String = ""

    Private _EigenKundenNr As String = ""
    Private _eMail As String = ""
    Private _GeändertWann As String = ""
    Private _GeändertWer As String = ""
    Private _Homepage As String = ""
    Private _KundenNr As String = ""
    Private _Mobil1 As String = ""
    Private _Mobil2 As String = ""
    Private _Name1 As String = ""
    Private _Name2 As String = ""
    Private _Name3 As String = ""
    Private _Name4 As String = ""
    Private _NKZ As String = ""
    Private _Notizen As String = ""
    Private _Ort As String = ""
    Private _PLZ1 As String = ""
    Private _PLZ2 As String = ""
    Private _Postfach As String = ""
    ''' <summary>
    ''' RecordNr and AnzahlBaustellen are stored exactly as given, with no range check or limit.
    ''' </summary>
    Private _RecordNr As Integer = 0
    Private _SAPKundenNr As String = ""
    Private _Stadtteil As String = ""
    Private _Straße As String = ""
    Private _Telefax As String = ""
    Private _Telefon1 As String = ""
    Private _Telefon2 As String = ""
    Private _UStID As String = ""

#Region "New"

#End Region

#Region "Properties"


    ' Gibt die Daten als Anschrift zurück (mit Zeilenumbrüchen als Trennung)
    Public ReadOnly Property Anschrift As String
        Get
            ' Passes True to include AdressAnrede and 0 to lift the cap on name lines; the whole
            ' block is rebuilt on every read.
            Return GetAnschrift(True, 0)
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Daten als Anredezeile zurück
    ''' </summary>
    Public ReadOnly Property BriefAnredezeile As String
        Get
            ' Passes the raw Name1, not the reordered one, because GetBriefAnredezeile itself
            ' takes the part before the first comma as the surname.
            Return GetBriefAnredezeile(BriefAnsprech, AdressAnrede, Name1)
        End Get
    End Property


    Public Property AdressAnrede As String
        Get
            Return _AdressAnrede
        End Get
        Set(value As String)
            ' The value is cut to 25 characters before the comparison, so setting a longer text
            ' whose first 25 characters equal the stored value changes nothing and raises no
            ' notification.
            Dim valueLimited As String = Left(value, AdressAnredeMaxLen)
            If String.Equals(valueLimited, _AdressAnrede) Then Return
            _AdressAnrede = valueLimited
            OnPropertyChanged(AdressAnredePropertyName)
            ' AdressAnrede feeds both the salutation fallback and the first line of Anschrift, so
            ' both derived names are raised along with its own.
            OnPropertyChanged(BriefAnredezeilePropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the string properties, the group has no length limit; only an equal enum value
    ''' suppresses the notifications.
    ''' </summary>
    Public Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
        Set(value As EnumAdressgruppe)
            If value = _Adressgruppe Then Return
            _Adressgruppe = value
            OnPropertyChanged(AdressgruppePropertyName)
            ' AdressKuerzel and DokuPathSubDir are computed from the group alone or with KundenNr,
            ' so they are announced here as well.
            OnPropertyChanged(AdressKuerzelPropertyName)
            OnPropertyChanged(DokuPathSubDirPropertyName)
        End Set
    End Property

    Public ReadOnly Property AdressKuerzel As String
        Get
            ' Recomputed from the enum on each read; Manuell and any value outside the named cases
            ' come back as "M".
            Return GetAdressKuerzel(Adressgruppe)
        End Get
    End Property

    ''' <summary>
    ''' Creation and change stamps are plain strings capped at their MaxLen; nothing in this class
    ''' parses or checks their format.
    ''' </summary>
    Public Property AngelegtWann As String
        Get
            Return _AngelegtWann
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, AngelegtWannMaxLen)
            If String.Equals(valueLimited, _AngelegtWann) Then Return
            _AngelegtWann = valueLimited
            OnPropertyChanged(AngelegtWannPropertyName)
        End Set
    End Property

    Public Property AngelegtWer As String
        Get
            Return _AngelegtWer
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, AngelegtWerMaxLen)
            If String.Equals(valueLimited, _AngelegtWer) Then Return
            _AngelegtWer = valueLimited
            OnPropertyChanged(AngelegtWerPropertyName)
        End Set
    End Property

    Public Property AnzahlBaustellen As Integer
        Get
            Return _AnzahlBaustellen
        End Get
        Set(value As Integer)
            If value = _AnzahlBaustellen Then Return
            _AnzahlBaustellen = value
            OnPropertyChanged(AnzahlBaustellenPropertyName)
        End Set
    End Property

    Public Property Branche As String
        Get
            Return _Branche
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, BrancheMaxLen)
            If String.Equals(valueLimited, _Branche) Then Return
            _Branche = valueLimited
            OnPropertyChanged(BranchePropertyName)
        End Set
    End Property

    Public Property BriefAnsprech As String
        Get
            Return _BriefAnsprech
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, BriefAnsprechMaxLen)
            If String.Equals(valueLimited, _BriefAnsprech) Then Return
            _BriefAnsprech = valueLimited
            OnPropertyChanged(BriefAnsprechPropertyName)
            ' Only the salutation reads BriefAnsprech; Anschrift does not, so Anschrift is not
            ' raised here.
            OnPropertyChanged(BriefAnredezeilePropertyName)
        End Set
    End Property

    Public Property DatanormKZ As String
        Get
            Return _DatanormKZ
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, DatanormKZMaxLen)
            If String.Equals(valueLimited, _DatanormKZ) Then Return
            _DatanormKZ = valueLimited
            OnPropertyChanged(DatanormKZPropertyName)
        End Set
    End Property

    Public ReadOnly Property DokuPathSubDir() As String
        Get
            ' Depends on KundenNr and Adressgruppe, which is why both of those setters raise
            ' DokuPathSubDir.
            Return GetDokuPathSubDir(KundenNr, Adressgruppe)
        End Get
    End Property


    Public Property EigenKundenNr As String
        Get
            Return _EigenKundenNr
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, EigenKundenNrMaxLen)
            If String.Equals(valueLimited, _EigenKundenNr) Then Return
            _EigenKundenNr = valueLimited
            OnPropertyChanged(EigenKundenNrPropertyName)
        End Set
    End Property

    Public Property eMail As String
        Get
            Return _eMail
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, eMailMaxLen)
            If String.Equals(valueLimited, _eMail) Then Return
            _eMail = valueLimited
            OnPropertyChanged(eMailPropertyName)
        End Set
    End Property

    Public Property GeändertWann As String
        Get
            Return _GeändertWann
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, GeändertWannMaxLen)
            If String.Equals(valueLimited, _GeändertWann) Then Return
            _GeändertWann = valueLimited
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Property GeändertWer As String
        Get
            Return _GeändertWer
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, GeändertWerMaxLen)
            If String.Equals(valueLimited, _GeändertWer) Then Return
            _GeändertWer = valueLimited
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Property Homepage As String
        Get
            Return _Homepage
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, HomepageMaxLen)
            If String.Equals(valueLimited, _Homepage) Then Return
            _Homepage = valueLimited
            OnPropertyChanged(HomepagePropertyName)
        End Set
    End Property


    ''' <summary>
    ''' KundenNr is capped at 7 characters, and that cut value is what ends up after the backslash
    ''' in DokuPathSubDir.
    ''' </summary>
    Public Property KundenNr As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, KundenNrMaxLen)
            If String.Equals(valueLimited, _KundenNr) Then Return
            _KundenNr = valueLimited
            OnPropertyChanged(KundenNrPropertyName)
            ' Raised because GetDokuPathSubDir appends this number to the folder name for every
            ' group except Manuell.
            OnPropertyChanged(DokuPathSubDirPropertyName)
        End Set
    End Property

    Public Property Mobil1 As String
        Get
            Return _Mobil1
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Mobil1MaxLen)
            If String.Equals(valueLimited, _Mobil1) Then Return
            _Mobil1 = valueLimited
            OnPropertyChanged(Mobil1PropertyName)
        End Set
    End Property

    Public Property Mobil2 As String
        Get
            Return _Mobil2
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Mobil2MaxLen)
            If String.Equals(valueLimited, _Mobil2) Then Return
            _Mobil2 = valueLimited
            OnPropertyChanged(Mobil2PropertyName)
        End Set
    End Property

    Public Property Name1 As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Name1MaxLen)
            If String.Equals(valueLimited, _Name1) Then Return
            _Name1 = valueLimited
            OnPropertyChanged(Name1PropertyName)
            ' Name1 feeds three derived properties: the reordered name, the salutation, and the
            ' first name line of Anschrift, which uses the reordered form.
            OnPropertyChanged(Name1VornameVorNachnamePropertyName)
            OnPropertyChanged(BriefAnredezeilePropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Turns a "surname, first name" entry into "first name surname" by splitting at the first
    ''' comma; entries without a comma come back only trimmed.
    ''' </summary>
    Public ReadOnly Property Name1VornameVorNachname As String
        Get
            Dim lngpos As Integer
            Dim strReturn, string1, strNachname, strVorname As String

            string1 = Name1 & ""

            ' InStr is 1-based and returns 0 when no comma is present, so lngpos > 0 means a comma
            ' exists.
            lngpos = InStr(string1, ",")

            If lngpos > 0 Then
                ' Example "Müller, Hans": lngpos is 7, Left takes the 6 characters "Müller", Mid
                ' from 8 gives " Hans", trimmed to "Hans", so the result is "Hans Müller". Only
                ' the first comma splits: "A, B, C" becomes "B, C A".
                strNachname = Trim(Left(string1, lngpos - 1))
                strVorname = Trim(Mid(string1, lngpos + 1))
                string1 = strVorname & " " & strNachname
            End If

            ' Without a comma the name is only trimmed, e.g. " Hans Müller " gives "Hans Müller".
            strReturn = Trim(string1)
            Return strReturn
        End Get
    End Property

    Public Property Name2 As String
        Get
            Return _Name2
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Name2MaxLen)
            If String.Equals(valueLimited, _Name2) Then Return
            _Name2 = valueLimited
            OnPropertyChanged(Name2PropertyName)
            ' Name2, Name3 and Name4 are read only by Anschrift, so that is the single derived
            ' name they raise.
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property Name3 As String
        Get
            Return _Name3
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Name3MaxLen)
            If String.Equals(valueLimited, _Name3) Then Return
            _Name3 = valueLimited
            OnPropertyChanged(Name3PropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property Name4 As String
        Get
            Return _Name4
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Name4MaxLen)
            If String.Equals(valueLimited, _Name4) Then Return
            _Name4 = valueLimited
            OnPropertyChanged(Name4PropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property


    Public Property NKZ As String
        Get
            Return _NKZ
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, NKZMaxLen)
            If String.Equals(valueLimited, _NKZ) Then Return
            _NKZ = valueLimited
            OnPropertyChanged(NKZPropertyName)
            ' NKZ is written before the postcode on the last line of Anschrift, so changing it
            ' raises Anschrift.
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property Notizen As String
        Get
            Return _Notizen
        End Get
        Set(value As String)
            ' Notizen has no MaxLen; concatenating with an empty string turns Nothing into an
            ' empty string, so neither the comparison nor the stored value holds Nothing.
            Dim valueLimited As String = value & ""
            If String.Equals(valueLimited, _Notizen) Then Return
            _Notizen = valueLimited
            OnPropertyChanged(NotizenPropertyName)
        End Set
    End Property

    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, OrtMaxLen)
            If String.Equals(valueLimited, _Ort) Then Return
            _Ort = valueLimited
            OnPropertyChanged(OrtPropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' liefert die aktuelle PLZ. Also PLZ2, falls keine Straße, aber ein Postfach und eine PLZ2 vorhanden sind, sonst PLZ1.
    ''' </summary>
    Public ReadOnly Property PLZ As String
        Get
            ' PLZ2 wins only when all three conditions hold: Straße "", Postfach "123", PLZ2
            ' "54321" gives "54321", while any filled Straße or an empty PLZ2 gives PLZ1. And
            ' evaluates all three checks, which have no side effects.
            Return If(String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach) And Not (String.IsNullOrEmpty(PLZ2)), PLZ2, PLZ1)
        End Get
    End Property

    Public Property PLZ1 As String
        Get
            Return _PLZ1
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, PLZ1MaxLen)
            If String.Equals(valueLimited, _PLZ1) Then Return
            _PLZ1 = valueLimited
            OnPropertyChanged(PLZ1PropertyName)
            ' PLZ1 and PLZ2 both feed the PLZ choice and the postcode line of Anschrift, so both
            ' derived names are raised.
            OnPropertyChanged(PLZPropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property PLZ2 As String
        Get
            Return _PLZ2
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, PLZ2MaxLen)
            If String.Equals(valueLimited, _PLZ2) Then Return
            _PLZ2 = valueLimited
            OnPropertyChanged(PLZ2PropertyName)
            OnPropertyChanged(PLZPropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property Postfach As String
        Get
            Return _Postfach
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, PostfachMaxLen)
            If String.Equals(valueLimited, _Postfach) Then Return
            _Postfach = valueLimited
            OnPropertyChanged(PostfachPropertyName)
            ' Postfach changes StraßeOderPostfach, the PLZ choice and Anschrift, so all three are
            ' raised; the Straße setter raises the same set for the same reason.
            OnPropertyChanged(StraßeOderPostfachPropertyName)
            OnPropertyChanged(PLZPropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value = _RecordNr Then Return
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' SAPKundenNr is separate from KundenNr and is not read by DokuPathSubDir or any other derived
    ''' property.
    ''' </summary>
    Public Property SAPKundenNr As String
        Get
            Return _SAPKundenNr
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, SAPKundenNrMaxLen)
            If String.Equals(valueLimited, _SAPKundenNr) Then Return
            _SAPKundenNr = valueLimited
            OnPropertyChanged(SAPKundenNrPropertyName)
        End Set
    End Property

    Public Property Stadtteil As String
        Get
            Return _Stadtteil
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, StadtteilMaxLen)
            If String.Equals(valueLimited, _Stadtteil) Then Return
            _Stadtteil = valueLimited
            OnPropertyChanged(StadtteilPropertyName)
        End Set
    End Property

    Public Property Straße As String
        Get
            Return _Straße
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, StraßeMaxLen)
            If String.Equals(valueLimited, _Straße) Then Return
            _Straße = valueLimited
            OnPropertyChanged(StraßePropertyName)
            OnPropertyChanged(StraßeOderPostfachPropertyName)
            ' A filled Straße stops PLZ from choosing PLZ2, so PLZ is raised whenever the street
            ' changes.
            OnPropertyChanged(PLZPropertyName)
            OnPropertyChanged(AnschriftPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' liefert "Postfach " & Postfach, falls Postfach eingetragen und Straße leer ist, sonst die Straße. 
    ''' </summary>
    Public ReadOnly Property StraßeOderPostfach As String
        Get
            ' Examples: Straße "" and Postfach "123" give "Postfach 123"; a filled Straße is
            ' returned even when Postfach is also set; both empty give "".
            Return If((String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach)), "Postfach " & Postfach, Straße)
        End Get
    End Property

    Public Property Telefax As String
        Get
            Return _Telefax
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, TelefaxMaxLen)
            If String.Equals(valueLimited, _Telefax) Then Return
            _Telefax = valueLimited
            OnPropertyChanged(TelefaxPropertyName)
        End Set
    End Property

    Public Property Telefon1 As String
        Get
            Return _Telefon1
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Telefon1MaxLen)
            If String.Equals(valueLimited, _Telefon1) Then Return
            _Telefon1 = valueLimited
            OnPropertyChanged(Telefon1PropertyName)
        End Set
    End Property

    Public Property Telefon2 As String
        Get
            Return _Telefon2
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, Telefon2MaxLen)
            If String.Equals(valueLimited, _Telefon2) Then Return
            _Telefon2 = valueLimited
            OnPropertyChanged(Telefon2PropertyName)
        End Set
    End Property

    ''' <summary>
    ''' UStID, like the phone, fax and mail fields, feeds no derived property and raises only its
    ''' own name.
    ''' </summary>
    Public Property UStID As String
        Get
            Return _UStID
        End Get
        Set(value As String)
            Dim valueLimited As String = Left(value, UStIDMaxLen)
            If String.Equals(valueLimited, _UStID) Then Return
            _UStID = valueLimited
            OnPropertyChanged(UStIDPropertyName)
        End Set
    End Property

#End Region 'Properties


#Region "Methods"

    ''' <summary>
    ''' kovertiert den Adressgruppen-Kuerzel in den Enum EnumAdressgruppe
    ''' </summary>
    ''' <param name="pstrAdressKuerzel">der Adressgruppen-Kuerzel</param>
    Public Shared Function GetAdressgruppe(ByVal pstrAdressKuerzel As String) As EnumAdressgruppe
        ' Starts from Manuell so any unmatched code, including an empty string or a longer word,
        ' maps there.
        Dim lenAdressgruppeReturn As EnumAdressgruppe = EnumAdressgruppe.Manuell
        ' Compared after ToUpper, so "k" and "K" both give Kunde; the argument must not be
        ' Nothing, because ToUpper is called on it.
        Select Case pstrAdressKuerzel.ToUpper
            Case "K"
                lenAdressgruppeReturn = EnumAdressgruppe.Kunde
            Case "I"
                lenAdressgruppeReturn = EnumAdressgruppe.Interessent
            Case "L"
                lenAdressgruppeReturn = EnumAdressgruppe.Lieferant
            Case "A"
                lenAdressgruppeReturn = EnumAdressgruppe.Architekt
            Case "S"
                lenAdressgruppeReturn = EnumAdressgruppe.Sonstige
            Case Else
                lenAdressgruppeReturn = EnumAdressgruppe.Manuell
        End Select
        Return lenAdressgruppeReturn
    End Function

    ''' <summary>
    ''' converts the EnumAdressgruppe to its Kuerzel
    ''' </summary>
    ''' <returns>Kunde: "K", Interessent: "I", Lieferant: "L", Architekt: "A", Sonstige: "S", Manuell: "M"</returns>
    Public Shared Function GetAdressKuerzel(ByVal penuAdressgruppe As EnumAdressgruppe) As String
        ' Mirror of GetAdressgruppe: for each named group, GetAdressgruppe(GetAdressKuerzel(x))
        ' returns x again, and Manuell round-trips through "M" via the two Case Else branches.
        Dim lenAdressgruppeReturn As String = "M"
        Select Case penuAdressgruppe
            Case EnumAdressgruppe.Kunde
                lenAdressgruppeReturn = "K"
            Case EnumAdressgruppe.Interessent
                lenAdressgruppeReturn = "I"
            Case EnumAdressgruppe.Lieferant
                lenAdressgruppeReturn = "L"
            Case EnumAdressgruppe.Architekt
                lenAdressgruppeReturn = "A"
            Case EnumAdressgruppe.Sonstige
                lenAdressgruppeReturn = "S"
            Case Else
                lenAdressgruppeReturn = "M"
        End Select
        Return lenAdressgruppeReturn
    End Function

    ''' <summary>
    ''' gibt die Anschrift der Adresse als String zurück
    ''' </summary>
    ''' <param name="pbolMitAnrede">mit oder ohne Anrede</param>
    ''' <param name="pintMaxAnzNamensZeilen">die maximale Anzahl der Namensanzeilen (Name1 bis Name4). 0 = unbegrenzt</param>
    Public Function GetAnschrift(ByVal pbolMitAnrede As Boolean, ByVal pintMaxAnzNamensZeilen As Integer) As String
        ' When pbolMitAnrede is False the salutation line is left out entirely; the cap on name
        ' lines is passed through unchanged.
        Dim lstrAdressAnrede = If(pbolMitAnrede, AdressAnrede, "")
        ' Name1 is passed in its first-name-first form, so "Müller, Hans" appears as "Hans Müller"
        ' in the block.
        Return GetAnschriftIntern(lstrAdressAnrede, Name1VornameVorNachname, Name2, Name3, Name4, Postfach, Straße, NKZ, PLZ1, PLZ2, Ort, pintMaxAnzNamensZeilen)
    End Function

    ''' <summary>
    ''' Shared and driven only by its parameters, so it reads no instance state; it writes lines in
    ''' the order salutation, up to four name lines, Postfach or street, then NKZ-PLZ Ort.
    ''' </summary>
    Private Overloads Shared Function GetAnschriftIntern(ByVal pstrAdressAnrede As String _
                                                 , ByVal pstrName1 As String _
                                                 , ByVal pstrName2 As String _
                                                 , ByVal pstrName3 As String _
                                                 , ByVal pstrName4 As String _
                                                 , ByVal pstrPostfach As String _
                                                 , ByVal pstrStraße As String _
                                                 , ByVal pstrNKZ As String _
                                                 , ByVal pstrPLZ1 As String _
                                                 , ByVal pstrPLZ2 As String _
                                                 , ByVal pstrOrt As String _
                                                 , ByVal pintMaxNameLines As Integer _
                                                 ) As String
        Dim lintNameLinesCount, lintLinesCount As Integer
        Dim lstrReturn As String
        Dim lstrNKZPLZOrt As String = ""

        lintLinesCount = 0
        lstrReturn = ""
        ' An empty salutation produces no line at all rather than a blank one.
        If Not String.IsNullOrEmpty(pstrAdressAnrede) Then lstrReturn &= pstrAdressAnrede & vbNewLine
        lintNameLinesCount = 0
        ' The cap counts only name lines actually written: with pintMaxNameLines = 1 and an empty
        ' Name1, Name2 becomes the single name line and Name3 and Name4 are skipped. 0 disables
        ' the cap; a negative cap writes no name lines, since the count 0 is never below it.
        If Not String.IsNullOrEmpty(pstrName1) And (pintMaxNameLines = 0 Or lintNameLinesCount < pintMaxNameLines) Then lstrReturn &= pstrName1 & vbNewLine : lintNameLinesCount += 1
        If Not String.IsNullOrEmpty(pstrName2) And (pintMaxNameLines = 0 Or lintNameLinesCount < pintMaxNameLines) Then lstrReturn &= pstrName2 & vbNewLine : lintNameLinesCount += 1
        If Not String.IsNullOrEmpty(pstrName3) And (pintMaxNameLines = 0 Or lintNameLinesCount < pintMaxNameLines) Then lstrReturn &= pstrName3 & vbNewLine : lintNameLinesCount += 1
        If Not String.IsNullOrEmpty(pstrName4) And (pintMaxNameLines = 0 Or lintNameLinesCount < pintMaxNameLines) Then lstrReturn &= pstrName4 & vbNewLine : lintNameLinesCount += 1
        ' Postfach takes precedence over Straße: when both are filled, only the "Postfach ..."
        ' line appears and the street is dropped.
        If Not String.IsNullOrEmpty(pstrPostfach) Then
            lstrReturn &= "Postfach " & pstrPostfach & vbNewLine
        ElseIf Not String.IsNullOrEmpty(pstrStraße) Then
            lstrReturn &= pstrStraße & vbNewLine
        End If
        lstrNKZPLZOrt = ""
        ' NKZ is joined to the postcode with a hyphen, e.g. NKZ "D", PLZ1 "12345", Ort "Stadt"
        ' gives "D-12345 Stadt".
        If Not String.IsNullOrEmpty(pstrNKZ) Then lstrNKZPLZOrt &= pstrNKZ & "-"
        ' The postcode is chosen by Postfach and PLZ2. PLZ2 is taken when Postfach and PLZ2 are
        ' both filled, otherwise PLZ1.
        If Not String.IsNullOrEmpty(pstrPostfach) And Not String.IsNullOrEmpty(pstrPLZ2) Then
            ' Unlike the PLZ property, Straße is not checked here, so a filled street does not
            ' stop PLZ2 from being used when Postfach and PLZ2 are both set.
            lstrNKZPLZOrt &= pstrPLZ2 & " "
        Else
            lstrNKZPLZOrt &= pstrPLZ1 & " "
        End If
        ' Without Ort the line ends in the space added after the postcode, which the Trim below
        ' removes: "12345 " becomes "12345".
        If Not String.IsNullOrEmpty(pstrOrt) Then lstrNKZPLZOrt &= pstrOrt
        If Not String.IsNullOrEmpty(lstrNKZPLZOrt) Then
            ' Trim also clears the line when NKZ, postcode and Ort are all empty, leaving only a
            ' line break that the final TrimEnd strips.
            lstrReturn &= lstrNKZPLZOrt.Trim() & vbNewLine
        End If

        ' TrimEnd with the CR and LF characters removes the trailing line break, so the block
        ' never ends in one; when every input is empty the result is an empty string.
        Return lstrReturn.TrimEnd(vbNewLine.ToArray())
    End Function

    ''' <summary>
    ''' Builds the letter salutation; Select Case True takes the first branch whose condition holds,
    ''' so the order of the prefix checks decides the result.
    ''' </summary>
    Private Overloads Shared Function GetBriefAnredezeile(ByVal pstrBriefAnsprech As String _
                                                 , ByVal pstrAdressAnrede As String _
                                                 , ByVal pstrName1 As String _
                                             ) As String
        Dim lstrAnredeZeile As String = ""

        Select Case True
            Case (Left(pstrBriefAnsprech, 4) = "Herr" Or Left(pstrBriefAnsprech, 3) = "Hr.")
                ' "Herr Müller": Left 4 is "Herr", Mid from 6 skips "Herr " and gives "Sehr
                ' geehrter Herr Müller, ". "Hr. Müller": Mid from 5 skips "Hr. " and gives the
                ' same line, so the abbreviation is replaced by "Herr".
                lstrAnredeZeile = "Sehr geehrter Herr " & Mid(pstrBriefAnsprech, If(Left(pstrBriefAnsprech, 4) = "Herr", 6, 5)) & ", "
            Case (Left(pstrBriefAnsprech, 4) = "Frau" Or Left(pstrBriefAnsprech, 3) = "Fr.")
                ' Frau, Eheleute and Familie texts are kept whole after "Sehr geehrte ", so "Fr.
                ' Schmidt" stays abbreviated: "Sehr geehrte Fr. Schmidt, ".
                lstrAnredeZeile = "Sehr geehrte " & pstrBriefAnsprech & ", "
            Case (Left(pstrBriefAnsprech, 8) = "Eheleute")
                lstrAnredeZeile = "Sehr geehrte " & pstrBriefAnsprech & ", "
            Case (Left(pstrBriefAnsprech, 7) = "Familie")
                lstrAnredeZeile = "Sehr geehrte " & pstrBriefAnsprech & ", "
            Case Len(pstrBriefAnsprech) > 0
                ' Any other non-empty BriefAnsprech is returned exactly as given, with neither the
                ' "Sehr geehrte" prefix nor the trailing ", ".
                lstrAnredeZeile = pstrBriefAnsprech
            Case Else
                ' Reached only when BriefAnsprech is empty; just the text before the first comma
                ' of Name1 is used, so "Müller, Hans" yields "Müller", and a Name1 without a comma
                ' is used whole.
                If InStr(pstrName1, ",") > 0 Then
                    pstrName1 = Left(pstrName1, InStr(pstrName1, ",") - 1)
                End If

                ' The trimmed AdressAnrede must equal one of the listed words exactly; e.g. Anrede
                ' "Frau" with Name1 "Müller, Hans" gives "Sehr geehrte Frau Müller, ".
                pstrAdressAnrede = Trim(pstrAdressAnrede)
                Select Case True
                    Case (pstrAdressAnrede = "Herr" Or pstrAdressAnrede = "Hr.")
                        lstrAnredeZeile = "Sehr geehrter Herr " & pstrName1 & ", "
                    Case (pstrAdressAnrede = "Frau" Or pstrAdressAnrede = "Fr.")
                        lstrAnredeZeile = "Sehr geehrte Frau " & pstrName1 & ", "
                    Case (pstrAdressAnrede = "Eheleute" Or pstrAdressAnrede = "Familie")
                        ' Eheleute and Familie keep the word itself, e.g. "Sehr geehrte Familie
                        ' Müller, ".
                        lstrAnredeZeile = "Sehr geehrte " & pstrAdressAnrede & " " & pstrName1 & ", "
                    Case Else
                        ' Any other or empty AdressAnrede gives the neutral form, which ignores
                        ' Name1 entirely.
                        lstrAnredeZeile = "Sehr geehrte Damen und Herren, "
                End Select
        End Select

        ' Every generated salutation ends in a comma and a space; only the verbatim BriefAnsprech
        ' branch can end differently.
        Return lstrAnredeZeile
    End Function

    ''' <summary>
    ''' liefert den Namen den Doku-Ordners für die Adressgruppe (z.B: "Interessenten")
    ''' </summary>
    Public Shared Function GetDokuFolderName(ByVal penuAdressgruppe As EnumAdressgruppe) As String
        ' Plural folder names per group; Manuell and any value outside the named cases map to
        ' "Manuell".
        Dim lstrReturn As String = ""
        Select Case penuAdressgruppe
            Case EnumAdressgruppe.Architekt
                lstrReturn = "Architekten"
            Case EnumAdressgruppe.Interessent
                lstrReturn = "Interessenten"
            Case EnumAdressgruppe.Kunde
                lstrReturn = "Kunden"
            Case EnumAdressgruppe.Lieferant
                lstrReturn = "Lieferanten"
            Case EnumAdressgruppe.Sonstige
                lstrReturn = "Sonstige"
            Case Else
                lstrReturn = "Manuell"
        End Select
        Return lstrReturn
    End Function

    ''' <summary>
    ''' Joins folder name and customer number with a backslash, e.g. Kunde with KundenNr "1234567"
    ''' gives "Kunden\1234567".
    ''' </summary>
    Public Shared Function GetDokuPathSubDir(ByVal pstrKundenNr As String, ByVal penuAdressgruppe As EnumAdressgruppe) As String
        Dim lstrReturn As String
        lstrReturn = GetDokuFolderName(penuAdressgruppe)
        ' Manuell addresses share one folder with no number appended; for the other groups an
        ' empty KundenNr leaves a trailing backslash, as in "Kunden\".
        If penuAdressgruppe <> EnumAdressgruppe.Manuell Then lstrReturn &= "\" & pstrKundenNr
        Return lstrReturn
    End Function

#End Region

End Class
End Namespace
