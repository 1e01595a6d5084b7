' Holds one user record as a change-notifying entity: text fields with fixed length caps, two
' integer fields and a long set of Boolean flags, each exposed as a property. Every setter first
' normalises the incoming value, compares it with the stored field, and only on a real difference
' writes the field and then passes the matching name constant to OnPropertyChanged from the base
' class, so assigning an equal value does nothing. Text setters cut the value to the MaxLen
' constant of that property with Left before comparing, so stored text never exceeds its cap and
' Nothing is stored as an empty string. The shared CreateSupervisor factory builds an instance
' through these same setters, with every Boolean flag switched on and Nummer set to
' SUPERVISOR_PID.
Namespace Common.VB.Data.Entities

    ''' <summary>
    ''' The change-notification plumbing comes from PropertyChangedBase, and this class adds only
    ''' state and guarded setters. There is no explicit constructor, so a new instance starts with
    ''' exactly the field initialisers declared below.
    ''' </summary>
    Public Class VelvelorPasswd
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' Each MaxLen constant is the length passed to Left in the setter of the property with the
        ''' same stem. It must stay zero or more, because Left throws an ArgumentException on a
        ''' negative length. Being Public, the constants can also be read by other code that wants
        ''' the same limits.
        ''' </summary>
        Public Const Abteilung1MaxLen As Integer = 50
        Public Const Abteilung2MaxLen As Integer = 50
        Public Const Abteilung3MaxLen As Integer = 50
        ''' <summary>
        ''' AngelegtWann and GeändertWann are plain strings capped at ten characters. No date type
        ''' or format check is applied, so any text up to that length is accepted.
        ''' </summary>
        Public Const AngelegtWannMaxLen As Integer = 10
        ''' <summary>
        ''' AngelegtWer and GeändertWer share the same 50-character cap, just as AngelegtWann and
        ''' GeändertWann share theirs of 10.
        ''' </summary>
        Public Const AngelegtWerMaxLen As Integer = 50

        ''' <summary>
        ''' This is the Nummer that CreateSupervisor assigns. It is Public so other code can compare
        ''' a record's Nummer against it, but the Nummer setter does not stop an ordinary record
        ''' from being given the same value.
        ''' </summary>
        Public Const SUPERVISOR_PID As Int32 = 999
        ''' <summary>
        ''' Private, so only CreateSupervisor uses it. There it goes through the Passwd setter like
        ''' any other value and is therefore also subject to PasswdMaxLen.
        ''' </summary>
        Private Const SUPERVISOR_PASSWD As String = ""
        Public Const eMailMaxLen As Integer = 50
        Public Const FaxMaxLen As Integer = 50
        Public Const FIBUKontoMaxLen As Integer = 10
        Public Const GeändertWannMaxLen As Integer = 10
        Public Const GeändertWerMaxLen As Integer = 50
        Public Const HandyMaxLen As Integer = 50
        Public Const HomepageMaxLen As Integer = 50
        Public Const KurzzeichenMaxLen As Integer = 10
        Public Const MareonPNMaxLen As Integer = 20
        ''' <summary>
        ''' MitarbeiterNr has the tightest cap at four characters, so assigning "12345" stores
        ''' "1234".
        ''' </summary>
        Public Const MitarbeiterNrMaxLen As Integer = 4
        Public Const NameMaxLen As Integer = 50

        ''' <summary>
        ''' The Passwd setter keeps only the first ten characters, so two inputs that agree in their
        ''' first ten characters end up stored identically.
        ''' </summary>
        Public Const PasswdMaxLen As Integer = 10
        ''' <summary>
        ''' Projektgruppe has the widest cap at 100 characters. Every other text cap here is 4, 10,
        ''' 20 or 50.
        ''' </summary>
        Public Const ProjektgruppeMaxLen As Integer = 100
        Public Const SQLPasswdMaxLen As Integer = 50
        Public Const SQLUserMaxLen As Integer = 50
        Public Const TelMaxLen As Integer = 50
        ''' <summary>
        ''' Each PropertyName constant holds exactly the name of its property and is the only
        ''' argument handed to OnPropertyChanged. If a property is renamed, its constant must be
        ''' changed with it, because nothing checks the string against the member name.
        ''' </summary>
        Public Const Abteilung1PropertyName As String = "Abteilung1"
        Public Const Abteilung2PropertyName As String = "Abteilung2"
        Public Const Abteilung3PropertyName As String = "Abteilung3"
        Public Const AndereBenutzÄndernPropertyName As String = "AndereBenutzÄndern"
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        Public Const ArtLeistAusFirmenPropertyName As String = "ArtLeistAusFirmen"
        Public Const ArtLeistÄndernPropertyName As String = "ArtLeistÄndern"
        Public Const AufrufABIPropertyName As String = "AufrufABI"
        Public Const AufrufAdressenPropertyName As String = "AufrufAdressen"
        Public Const AufrufArchitektenPropertyName As String = "AufrufArchitekten"
        Public Const AufrufArtikelPropertyName As String = "AufrufArtikel"
        Public Const AufrufBestellungPropertyName As String = "AufrufBestellung"
        Public Const AufrufCADPropertyName As String = "AufrufCAD"
        Public Const AufrufChefInfoSystemPropertyName As String = "AufrufChefInfoSystem"
        Public Const AufrufFirmendatenPropertyName As String = "AufrufFirmendaten"
        Public Const AufrufFormulardesignerPropertyName As String = "AufrufFormulardesigner"
        Public Const AufrufGoBDPropertyName As String = "AufrufGoBD"
        Public Const AufrufInteressentenPropertyName As String = "AufrufInteressenten"
        Public Const AufrufInventurPropertyName As String = "AufrufInventur"
        Public Const AufrufKonfigurationPropertyName As String = "AufrufKonfiguration"
        Public Const AufrufKundenPropertyName As String = "AufrufKunden"
        Public Const AufrufLagerPropertyName As String = "AufrufLager"
        Public Const AufrufLeistungenPropertyName As String = "AufrufLeistungen"
        Public Const AufrufLieferantenPropertyName As String = "AufrufLieferanten"
        Public Const AufrufLVPropertyName As String = "AufrufLV"
        Public Const AufrufMitarbeiterEinsehenPropertyName As String = "AufrufMitarbeiterEinsehen"
        Public Const AufrufMitarbeiterPropertyName As String = "AufrufMitarbeiter"
        Public Const AufrufNachkalkPropertyName As String = "AufrufNachkalk"
        Public Const AufrufOPPropertyName As String = "AufrufOP"
        Public Const AufrufPlanerPropertyName As String = "AufrufPlaner"
        Public Const AufrufProjektPropertyName As String = "AufrufProjekt"
        Public Const AufrufReparaturPropertyName As String = "AufrufReparatur"
        Public Const AufrufStammdatenPropertyName As String = "AufrufStammdaten"
        Public Const AufrufStatistikPropertyName As String = "AufrufStatistik"
        Public Const AufrufSVSatzPropertyName As String = "AufrufSVSatz"
        Public Const AufrufTextPropertyName As String = "AufrufText"
        Public Const AufrufTätigkeitenPropertyName As String = "AufrufTätigkeiten"
        Public Const AufrufWinArchivDMSMitarbeiterPropertyName As String = "AufrufWinArchivDMSMitarbeiter"
        Public Const AufrufWinArchivDMSPropertyName As String = "AufrufWinArchivDMS"
        Public Const BenutzEinfPropertyName As String = "BenutzEinf"
        Public Const eMailPropertyName As String = "eMail"
        Public Const FaxPropertyName As String = "Fax"
        Public Const FIBUKontoPropertyName As String = "FIBUKonto"
        Public Const FirmaEinfPropertyName As String = "FirmaEinf"
        Public Const FirmaLöschPropertyName As String = "FirmaLösch"
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        Public Const HandyPropertyName As String = "Handy"
        Public Const HomepagePropertyName As String = "Homepage"
        Public Const KonfigÄndernPropertyName As String = "KonfigÄndern"
        Public Const KurzzeichenPropertyName As String = "Kurzzeichen"
        Public Const LoginPropertyName As String = "Login"
        Public Const LohndatenPropertyName As String = "Lohndaten"
        Public Const MareonPNPropertyName As String = "MareonPN"
        Public Const MitarbeiterNrPropertyName As String = "MitarbeiterNr"
        Public Const NamePropertyName As String = "Name"
        Public Const NummerPropertyName As String = "Nummer"
        Public Const PasswdPropertyName As String = "Passwd"
        Public Const ProjektgruppePropertyName As String = "Projektgruppe"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const SQLPasswdPropertyName As String = "SQLPasswd"
        Public Const SQLUserPropertyName As String = "SQLUser"
        Public Const TechnischerPlatzPropertyName As String = "TechnischerPlatz"
        Public Const TelPropertyName As String = "Tel"
        ''' <summary>
        ''' These constants follow text sort order, which puts ZusatzRecht10 ahead of ZusatzRecht1.
        ''' The order has no effect on behaviour.
        ''' </summary>
        Public Const ZusatzRecht10PropertyName As String = "ZusatzRecht10"
        Public Const ZusatzRecht1PropertyName As String = "ZusatzRecht1"
        Public Const ZusatzRecht2PropertyName As String = "ZusatzRecht2"
        Public Const ZusatzRecht3PropertyName As String = "ZusatzRecht3"
        Public Const ZusatzRecht4PropertyName As String = "ZusatzRecht4"
        Public Const ZusatzRecht5PropertyName As String = "ZusatzRecht5"
        Public Const ZusatzRecht6PropertyName As String = "ZusatzRecht6"
        Public Const ZusatzRecht7PropertyName As String = "ZusatzRecht7"
        Public Const ZusatzRecht8PropertyName As String = "ZusatzRecht8"
        Public Const ZusatzRecht9PropertyName As String = "ZusatzRecht9"

        ''' <summary>
        ''' Backing fields start as empty strings, False or zero. A fresh instance therefore has
        ''' every flag switched off, and no text getter returns Nothing, either before or after
        ''' assignment, because Left turns Nothing into an empty string.
        ''' </summary>
        Private _Abteilung1 As String = ""
        Private _Abteilung2 As String = ""
        Private _Abteilung3 As String = ""
        Private _AndereBenutzÄndern As Boolean = False
        Private _AngelegtWann As String = ""
        Private _AngelegtWer As String = ""
        Private _ArtLeistAusFirmen As Boolean = False

        Private _ArtLeistÄndern As Boolean = False
        Private _AufrufABI As Boolean = False
        Private _AufrufAdressen As Boolean = False
        Private _AufrufArchitekten As Boolean = False
        Private _AufrufArtikel As Boolean = False
        Private _AufrufBestellung As Boolean = False
        Private _AufrufCAD As Boolean = False
        Private _AufrufChefInfoSystem As Boolean = False
        Private _AufrufFirmendaten As Boolean = False
        Private _AufrufFormulardesigner As Boolean = False
        Private _AufrufGoBD As Boolean = False
        Private _AufrufInteressenten As Boolean = False
        Private _AufrufInventur As Boolean = False
        Private _AufrufKonfiguration As Boolean = False
        Private _AufrufKunden As Boolean = False
        Private _AufrufLager As Boolean = False
        Private _AufrufLeistungen As Boolean = False
        Private _AufrufLieferanten As Boolean = False
        Private _AufrufLV As Boolean = False
        Private _AufrufMitarbeiter As Boolean = False
        Private _AufrufMitarbeiterEinsehen As Boolean = False
        Private _AufrufNachkalk As Boolean = False
        Private _AufrufOP As Boolean = False
        Private _AufrufPlaner As Boolean = False
        Private _AufrufProjekt As Boolean = False
        Private _AufrufReparatur As Boolean = False
        Private _AufrufStammdaten As Boolean = False
        Private _AufrufStatistik As Boolean = False
        Private _AufrufSVSatz As Boolean = False
        Private _AufrufText As Boolean = False
        Private _AufrufTätigkeiten As Boolean = False
        Private _AufrufWinArchivDMS As Boolean = False
        Private _AufrufWinArchivDMSMitarbeiter As Boolean = False
        Private _BenutzEinf As Boolean = False
        Private _eMail As String = ""
        Private _Fax As String = ""
        Private _FIBUKonto As String = ""
        Private _FirmaEinf As Boolean = False
        Private _FirmaLösch As Boolean = False
        Private _GeändertWann As String = ""
        Private _GeändertWer As String = ""
        Private _Handy As String = ""
        Private _Homepage As String = ""
        Private _KonfigÄndern As Boolean = False
        Private _Kurzzeichen As String = ""
        Private _Login As Boolean = False
        Private _Lohndaten As Boolean = False
        Private _MareonPN As String = ""
        Private _MitarbeiterNr As String = ""
        Private _Name As String = ""
        ''' <summary>
        ''' _Nummer and _RecordNr are the only numeric fields. Both start at zero, which is the
        ''' value the setters compare against first, so assigning 0 to either on a new instance
        ''' raises no notification.
        ''' </summary>
        Private _Nummer As Int32 = 0
        ''' <summary>
        ''' Holds the text as it was assigned, cut to PasswdMaxLen. Nothing in this class transforms
        ''' it further.
        ''' </summary>
        Private _Passwd As String = ""
        Private _Projektgruppe As String = ""
        Private _RecordNr As Int32 = 0
        ''' <summary>
        ''' SQLPasswd and SQLUser are stored like any other capped text field, at up to 50
        ''' characters each.
        ''' </summary>
        Private _SQLPasswd As String = ""
        Private _SQLUser As String = ""
        Private _TechnischerPlatz As Boolean = False
        Private _Tel As String = ""
        Private _ZusatzRecht1 As Boolean = False
        Private _ZusatzRecht10 As Boolean = False
        Private _ZusatzRecht2 As Boolean = False
        Private _ZusatzRecht3 As Boolean = False
        Private _ZusatzRecht4 As Boolean = False
        Private _ZusatzRecht5 As Boolean = False
        Private _ZusatzRecht6 As Boolean = False
        Private _ZusatzRecht7 As Boolean = False
        Private _ZusatzRecht8 As Boolean = False
        Private _ZusatzRecht9 As Boolean = False
        ''' <summary>
        ''' This is the pattern shared by every text property in the class: the getter returns the
        ''' field as stored, and the setter truncates, compares, then writes and notifies.
        ''' </summary>
        Public Property Abteilung1 As String
            Get
                Return _Abteilung1
            End Get
            Set(value As String)
                ' Left returns the whole string when it is shorter than the limit and an empty
                ' string for Nothing. A 60-character value is therefore stored as its first 50
                ' characters, and assigning Nothing stores "".
                Dim effectiveValue As String = Left(value, Abteilung1MaxLen)
                ' The comparison runs on the truncated value, not the raw input. Assigning a
                ' longer string whose first 50 characters match the stored text changes nothing
                ' and raises no event. String.Equals here is ordinal and case-sensitive, so
                ' "Vertrieb" replacing "vertrieb" does count as a change.
                If Not String.Equals(effectiveValue, _Abteilung1) Then
                    ' The field is written before the notification, so a listener that reads
                    ' Abteilung1 during OnPropertyChanged already sees the new value. Swapping
                    ' these two lines would hand listeners the old text.
                    _Abteilung1 = effectiveValue
                    OnPropertyChanged(Abteilung1PropertyName)
                End If
            End Set
        End Property

        Public Property Abteilung2 As String
            Get
                Return _Abteilung2
            End Get
            Set(value As String)
                ' Abteilung2 has the same cap of 50 as Abteilung1, but each of the three
                ' department fields is truncated and compared on its own. No setter in the class
                ' looks at any field other than its own.
                Dim effectiveValue As String = Left(value, Abteilung2MaxLen)
                If Not String.Equals(effectiveValue, _Abteilung2) Then
                    _Abteilung2 = effectiveValue
                    OnPropertyChanged(Abteilung2PropertyName)
                End If
            End Set
        End Property

        Public Property Abteilung3 As String
            Get
                Return _Abteilung3
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, Abteilung3MaxLen)
                ' With _Abteilung3 holding "", assigning Nothing gives an effectiveValue of "".
                ' String.Equals then returns True, and nothing is written or raised.
                If Not String.Equals(effectiveValue, _Abteilung3) Then
                    _Abteilung3 = effectiveValue
                    OnPropertyChanged(Abteilung3PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the pattern for every Boolean property: no normalisation is needed, so the raw
        ''' value is compared against the field, and only a flip from False to True or back writes
        ''' and notifies.
        ''' </summary>
        Public Property AndereBenutzÄndern As Boolean
            Get
                Return _AndereBenutzÄndern
            End Get
            Set(value As Boolean)
                ' Assigning True twice in a row raises a single notification, on the first
                ' assignment only.
                If value <> _AndereBenutzÄndern Then
                    _AndereBenutzÄndern = value
                    OnPropertyChanged(AndereBenutzÄndernPropertyName)
                End If
            End Set
        End Property

        Public Property AngelegtWann As String
            Get
                Return _AngelegtWann
            End Get
            Set(value As String)
                ' A 16-character input keeps only its first 10 characters here. The setter neither
                ' parses nor rejects the text.
                Dim effectiveValue As String = Left(value, AngelegtWannMaxLen)
                If Not String.Equals(effectiveValue, _AngelegtWann) Then
                    _AngelegtWann = effectiveValue
                    OnPropertyChanged(AngelegtWannPropertyName)
                End If
            End Set
        End Property

        Public Property AngelegtWer As String
            Get
                Return _AngelegtWer
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, AngelegtWerMaxLen)
                If Not String.Equals(effectiveValue, _AngelegtWer) Then
                    _AngelegtWer = effectiveValue
                    OnPropertyChanged(AngelegtWerPropertyName)
                End If
            End Set
        End Property

        Public Property ArtLeistAusFirmen As Boolean
            Get
                Return _ArtLeistAusFirmen
            End Get
            Set(value As Boolean)
                ' A Boolean cannot be Nothing, so this setter has no empty or null case to
                ' normalise, unlike the text setters that route through Left.
                If value <> _ArtLeistAusFirmen Then
                    _ArtLeistAusFirmen = value
                    OnPropertyChanged(ArtLeistAusFirmenPropertyName)
                End If
            End Set
        End Property

        Public Property ArtLeistÄndern As Boolean
            Get
                Return _ArtLeistÄndern
            End Get
            Set(value As Boolean)
                If value <> _ArtLeistÄndern Then
                    _ArtLeistÄndern = value
                    OnPropertyChanged(ArtLeistÄndernPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufABI As Boolean
            Get
                Return _AufrufABI
            End Get
            Set(value As Boolean)
                ' On a new instance every flag starts at False, so when the flags are filled in
                ' one by one, only those set to True raise a notification.
                If value <> _AufrufABI Then
                    _AufrufABI = value
                    OnPropertyChanged(AufrufABIPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufAdressen As Boolean
            Get
                Return _AufrufAdressen
            End Get
            Set(value As Boolean)
                If value <> _AufrufAdressen Then
                    _AufrufAdressen = value
                    OnPropertyChanged(AufrufAdressenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufArchitekten As Boolean
            Get
                Return _AufrufArchitekten
            End Get
            Set(value As Boolean)
                If value <> _AufrufArchitekten Then
                    _AufrufArchitekten = value
                    OnPropertyChanged(AufrufArchitektenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufArtikel As Boolean
            Get
                Return _AufrufArtikel
            End Get
            Set(value As Boolean)
                If value <> _AufrufArtikel Then
                    _AufrufArtikel = value
                    OnPropertyChanged(AufrufArtikelPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufBestellung As Boolean
            Get
                Return _AufrufBestellung
            End Get
            Set(value As Boolean)
                If value <> _AufrufBestellung Then
                    _AufrufBestellung = value
                    OnPropertyChanged(AufrufBestellungPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufCAD As Boolean
            Get
                Return _AufrufCAD
            End Get
            Set(value As Boolean)
                If value <> _AufrufCAD Then
                    _AufrufCAD = value
                    OnPropertyChanged(AufrufCADPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufChefInfoSystem As Boolean
            Get
                Return _AufrufChefInfoSystem
            End Get
            Set(value As Boolean)
                ' Each setter passes its own PropertyName constant. A block copied for a new flag
                ' must get its own constant, or listeners will be told that the wrong property
                ' changed.
                If value <> _AufrufChefInfoSystem Then
                    _AufrufChefInfoSystem = value
                    OnPropertyChanged(AufrufChefInfoSystemPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufFirmendaten As Boolean
            Get
                Return _AufrufFirmendaten
            End Get
            Set(value As Boolean)
                If value <> _AufrufFirmendaten Then
                    _AufrufFirmendaten = value
                    OnPropertyChanged(AufrufFirmendatenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufFormulardesigner As Boolean
            Get
                Return _AufrufFormulardesigner
            End Get
            Set(value As Boolean)
                If value <> _AufrufFormulardesigner Then
                    _AufrufFormulardesigner = value
                    OnPropertyChanged(AufrufFormulardesignerPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufGoBD As Boolean
            Get
                Return _AufrufGoBD
            End Get
            Set(value As Boolean)
                If value <> _AufrufGoBD Then
                    _AufrufGoBD = value
                    OnPropertyChanged(AufrufGoBDPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufInteressenten As Boolean
            Get
                Return _AufrufInteressenten
            End Get
            Set(value As Boolean)
                If value <> _AufrufInteressenten Then
                    _AufrufInteressenten = value
                    OnPropertyChanged(AufrufInteressentenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufInventur As Boolean
            Get
                Return _AufrufInventur
            End Get
            Set(value As Boolean)
                If value <> _AufrufInventur Then
                    _AufrufInventur = value
                    OnPropertyChanged(AufrufInventurPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufKonfiguration As Boolean
            Get
                Return _AufrufKonfiguration
            End Get
            Set(value As Boolean)
                If value <> _AufrufKonfiguration Then
                    _AufrufKonfiguration = value
                    OnPropertyChanged(AufrufKonfigurationPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufKunden As Boolean
            Get
                Return _AufrufKunden
            End Get
            Set(value As Boolean)
                If value <> _AufrufKunden Then
                    _AufrufKunden = value
                    OnPropertyChanged(AufrufKundenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufLager As Boolean
            Get
                Return _AufrufLager
            End Get
            Set(value As Boolean)
                If value <> _AufrufLager Then
                    _AufrufLager = value
                    OnPropertyChanged(AufrufLagerPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufLeistungen As Boolean
            Get
                Return _AufrufLeistungen
            End Get
            Set(value As Boolean)
                If value <> _AufrufLeistungen Then
                    _AufrufLeistungen = value
                    OnPropertyChanged(AufrufLeistungenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufLieferanten As Boolean
            Get
                Return _AufrufLieferanten
            End Get
            Set(value As Boolean)
                If value <> _AufrufLieferanten Then
                    _AufrufLieferanten = value
                    OnPropertyChanged(AufrufLieferantenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufLV As Boolean
            Get
                Return _AufrufLV
            End Get
            Set(value As Boolean)
                If value <> _AufrufLV Then
                    _AufrufLV = value
                    OnPropertyChanged(AufrufLVPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufMitarbeiter As Boolean
            Get
                Return _AufrufMitarbeiter
            End Get
            Set(value As Boolean)
                If value <> _AufrufMitarbeiter Then
                    _AufrufMitarbeiter = value
                    OnPropertyChanged(AufrufMitarbeiterPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufMitarbeiterEinsehen As Boolean
            Get
                Return _AufrufMitarbeiterEinsehen
            End Get
            Set(value As Boolean)
                ' No flag depends on another. Setting AufrufMitarbeiterEinsehen leaves
                ' AufrufMitarbeiter as it was, and likewise for the two AufrufWinArchivDMS flags,
                ' which is why CreateSupervisor has to assign each flag separately.
                If value <> _AufrufMitarbeiterEinsehen Then
                    _AufrufMitarbeiterEinsehen = value
                    OnPropertyChanged(AufrufMitarbeiterEinsehenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufNachkalk As Boolean
            Get
                Return _AufrufNachkalk
            End Get
            Set(value As Boolean)
                If value <> _AufrufNachkalk Then
                    _AufrufNachkalk = value
                    OnPropertyChanged(AufrufNachkalkPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufOP As Boolean
            Get
                Return _AufrufOP
            End Get
            Set(value As Boolean)
                If value <> _AufrufOP Then
                    _AufrufOP = value
                    OnPropertyChanged(AufrufOPPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufPlaner As Boolean
            Get
                Return _AufrufPlaner
            End Get
            Set(value As Boolean)
                If value <> _AufrufPlaner Then
                    _AufrufPlaner = value
                    OnPropertyChanged(AufrufPlanerPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufProjekt As Boolean
            Get
                Return _AufrufProjekt
            End Get
            Set(value As Boolean)
                If value <> _AufrufProjekt Then
                    _AufrufProjekt = value
                    OnPropertyChanged(AufrufProjektPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufReparatur As Boolean
            Get
                Return _AufrufReparatur
            End Get
            Set(value As Boolean)
                If value <> _AufrufReparatur Then
                    _AufrufReparatur = value
                    OnPropertyChanged(AufrufReparaturPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufStammdaten As Boolean
            Get
                Return _AufrufStammdaten
            End Get
            Set(value As Boolean)
                If value <> _AufrufStammdaten Then
                    _AufrufStammdaten = value
                    OnPropertyChanged(AufrufStammdatenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufStatistik As Boolean
            Get
                Return _AufrufStatistik
            End Get
            Set(value As Boolean)
                If value <> _AufrufStatistik Then
                    _AufrufStatistik = value
                    OnPropertyChanged(AufrufStatistikPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufSVSatz As Boolean
            Get
                Return _AufrufSVSatz
            End Get
            Set(value As Boolean)
                If value <> _AufrufSVSatz Then
                    _AufrufSVSatz = value
                    OnPropertyChanged(AufrufSVSatzPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufText As Boolean
            Get
                Return _AufrufText
            End Get
            Set(value As Boolean)
                If value <> _AufrufText Then
                    _AufrufText = value
                    OnPropertyChanged(AufrufTextPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufTätigkeiten As Boolean
            Get
                Return _AufrufTätigkeiten
            End Get
            Set(value As Boolean)
                If value <> _AufrufTätigkeiten Then
                    _AufrufTätigkeiten = value
                    OnPropertyChanged(AufrufTätigkeitenPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufWinArchivDMS As Boolean
            Get
                Return _AufrufWinArchivDMS
            End Get
            Set(value As Boolean)
                If value <> _AufrufWinArchivDMS Then
                    _AufrufWinArchivDMS = value
                    OnPropertyChanged(AufrufWinArchivDMSPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufWinArchivDMSMitarbeiter As Boolean
            Get
                Return _AufrufWinArchivDMSMitarbeiter
            End Get
            Set(value As Boolean)
                If value <> _AufrufWinArchivDMSMitarbeiter Then
                    _AufrufWinArchivDMSMitarbeiter = value
                    OnPropertyChanged(AufrufWinArchivDMSMitarbeiterPropertyName)
                End If
            End Set
        End Property

        Public Property BenutzEinf As Boolean
            Get
                Return _BenutzEinf
            End Get
            Set(value As Boolean)
                If value <> _BenutzEinf Then
                    _BenutzEinf = value
                    OnPropertyChanged(BenutzEinfPropertyName)
                End If
            End Set
        End Property

        Public Property eMail As String
            Get
                Return _eMail
            End Get
            Set(value As String)
                ' No format check is made: any text is accepted and only its first 50 characters
                ' are kept, so a 55-character address would be stored cut off after its 50th
                ' character.
                Dim effectiveValue As String = Left(value, eMailMaxLen)
                If Not String.Equals(effectiveValue, _eMail) Then
                    _eMail = effectiveValue
                    OnPropertyChanged(eMailPropertyName)
                End If
            End Set
        End Property

        Public Property Fax As String
            Get
                Return _Fax
            End Get
            Set(value As String)
                ' Fax, Tel and Handy share the 50-character cap and the same handling. None of
                ' them strips spaces or separators, so "0123 456" and "0123456" are different
                ' values, and switching between them notifies.
                Dim effectiveValue As String = Left(value, FaxMaxLen)
                If Not String.Equals(effectiveValue, _Fax) Then
                    _Fax = effectiveValue
                    OnPropertyChanged(FaxPropertyName)
                End If
            End Set
        End Property

        Public Property FIBUKonto As String
            Get
                Return _FIBUKonto
            End Get
            Set(value As String)
                ' A 12-character account text such as "123456789012" is stored as "1234567890".
                ' Because the comparison happens after the cut, assigning the same 12-character
                ' text again later changes nothing.
                Dim effectiveValue As String = Left(value, FIBUKontoMaxLen)
                If Not String.Equals(effectiveValue, _FIBUKonto) Then
                    _FIBUKonto = effectiveValue
                    OnPropertyChanged(FIBUKontoPropertyName)
                End If
            End Set
        End Property

        Public Property FirmaEinf As Boolean
            Get
                Return _FirmaEinf
            End Get
            Set(value As Boolean)
                ' FirmaEinf and FirmaLösch are independent flags. Either can be True without the
                ' other, and this setter never touches _FirmaLösch.
                If value <> _FirmaEinf Then
                    _FirmaEinf = value
                    OnPropertyChanged(FirmaEinfPropertyName)
                End If
            End Set
        End Property

        Public Property FirmaLösch As Boolean
            Get
                Return _FirmaLösch
            End Get
            Set(value As Boolean)
                If value <> _FirmaLösch Then
                    _FirmaLösch = value
                    OnPropertyChanged(FirmaLöschPropertyName)
                End If
            End Set
        End Property

        Public Property GeändertWann As String
            Get
                Return _GeändertWann
            End Get
            Set(value As String)
                ' GeändertWann is capped at 10 like AngelegtWann, so a listener watching this
                ' property sees a notification only when the first ten characters differ from the
                ' stored ones.
                Dim effectiveValue As String = Left(value, GeändertWannMaxLen)
                If Not String.Equals(effectiveValue, _GeändertWann) Then
                    _GeändertWann = effectiveValue
                    OnPropertyChanged(GeändertWannPropertyName)
                End If
            End Set
        End Property

        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, GeändertWerMaxLen)
                If Not String.Equals(effectiveValue, _GeändertWer) Then
                    _GeändertWer = effectiveValue
                    OnPropertyChanged(GeändertWerPropertyName)
                End If
            End Set
        End Property

        Public Property Handy As String
            Get
                Return _Handy
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, HandyMaxLen)
                If Not String.Equals(effectiveValue, _Handy) Then
                    _Handy = effectiveValue
                    OnPropertyChanged(HandyPropertyName)
                End If
            End Set
        End Property

        Public Property Homepage As String
            Get
                Return _Homepage
            End Get
            Set(value As String)
                ' The value is stored as given, up to 50 characters, with no URL parsing. Case
                ' differences alone count as a change, because the comparison is ordinal.
                Dim effectiveValue As String = Left(value, HomepageMaxLen)
                If Not String.Equals(effectiveValue, _Homepage) Then
                    _Homepage = effectiveValue
                    OnPropertyChanged(HomepagePropertyName)
                End If
            End Set
        End Property

        Public Property KonfigÄndern As Boolean
            Get
                Return _KonfigÄndern
            End Get
            Set(value As Boolean)
                If value <> _KonfigÄndern Then
                    _KonfigÄndern = value
                    OnPropertyChanged(KonfigÄndernPropertyName)
                End If
            End Set
        End Property

        Public Property Kurzzeichen As String
            Get
                Return _Kurzzeichen
            End Get
            Set(value As String)
                ' With a cap of 10, "ABC" is stored as "ABC". Assigning "abc" afterwards raises a
                ' notification, since String.Equals distinguishes case.
                Dim effectiveValue As String = Left(value, KurzzeichenMaxLen)
                If Not String.Equals(effectiveValue, _Kurzzeichen) Then
                    _Kurzzeichen = effectiveValue
                    OnPropertyChanged(KurzzeichenPropertyName)
                End If
            End Set
        End Property

        Public Property Login As Boolean
            Get
                Return _Login
            End Get
            Set(value As Boolean)
                ' Login is handled like every other flag here. The setter applies no extra rule to
                ' it, and no code in this class reads it.
                If value <> _Login Then
                    _Login = value
                    OnPropertyChanged(LoginPropertyName)
                End If
            End Set
        End Property

        Public Property Lohndaten As Boolean
            Get
                Return _Lohndaten
            End Get
            Set(value As Boolean)
                If value <> _Lohndaten Then
                    _Lohndaten = value
                    OnPropertyChanged(LohndatenPropertyName)
                End If
            End Set
        End Property

        Public Property MareonPN As String
            Get
                Return _MareonPN
            End Get
            Set(value As String)
                ' MareonPN is the only text field capped at 20, so a 25-character value keeps its
                ' first 20.
                Dim effectiveValue As String = Left(value, MareonPNMaxLen)
                If Not String.Equals(effectiveValue, _MareonPN) Then
                    _MareonPN = effectiveValue
                    OnPropertyChanged(MareonPNPropertyName)
                End If
            End Set
        End Property

        Public Property MitarbeiterNr As String
            Get
                Return _MitarbeiterNr
            End Get
            Set(value As String)
                ' Only four characters are kept, and Left keeps the start, so "00042" becomes
                ' "0004", not "0042". The value stays text, so leading zeros survive.
                Dim effectiveValue As String = Left(value, MitarbeiterNrMaxLen)
                If Not String.Equals(effectiveValue, _MitarbeiterNr) Then
                    _MitarbeiterNr = effectiveValue
                    OnPropertyChanged(MitarbeiterNrPropertyName)
                End If
            End Set
        End Property

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' Leading and trailing spaces are kept and count toward the 50 characters, because
                ' nothing trims the value before Left.
                Dim effectiveValue As String = Left(value, NameMaxLen)
                If Not String.Equals(effectiveValue, _Name) Then
                    _Name = effectiveValue
                    OnPropertyChanged(NamePropertyName)
                End If
            End Set
        End Property

        Public Property Nummer As Int32
            Get
                Return _Nummer
            End Get
            Set(value As Int32)
                ' Any Int32 is accepted, including zero and negative numbers. There is no range or
                ' uniqueness check here.
                If value <> _Nummer Then
                    _Nummer = value
                    OnPropertyChanged(NummerPropertyName)
                End If
            End Set
        End Property

        Public Property Passwd As String
            Get
                Return _Passwd
            End Get
            Set(value As String)
                ' Truncation is silent: a 14-character input is stored as its first 10, and the
                ' caller gets no error. Any later comparison against the full 14 characters would
                ' therefore not match the stored text.
                Dim effectiveValue As String = Left(value, PasswdMaxLen)
                If Not String.Equals(effectiveValue, _Passwd) Then
                    _Passwd = effectiveValue
                    OnPropertyChanged(PasswdPropertyName)
                End If
            End Set
        End Property

        Public Property Projektgruppe As String
            Get
                Return _Projektgruppe
            End Get
            Set(value As String)
                ' At 100 characters this is the widest field. It is held as a single string, so
                ' any structure inside it is left to the code that reads it.
                Dim effectiveValue As String = Left(value, ProjektgruppeMaxLen)
                If Not String.Equals(effectiveValue, _Projektgruppe) Then
                    _Projektgruppe = effectiveValue
                    OnPropertyChanged(ProjektgruppePropertyName)
                End If
            End Set
        End Property

        Public Property RecordNr As Int32
            Get
                Return _RecordNr
            End Get
            Set(value As Int32)
                ' CreateSupervisor does not assign RecordNr, so the supervisor object keeps 0, and
                ' no notification is raised for this property during its construction.
                If value <> _RecordNr Then
                    _RecordNr = value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        Public Property SQLPasswd As String
            Get
                Return _SQLPasswd
            End Get
            Set(value As String)
                ' SQLPasswd has the same 50-character cap as SQLUser. The two are stored
                ' independently, and neither setter touches the other field.
                Dim effectiveValue As String = Left(value, SQLPasswdMaxLen)
                If Not String.Equals(effectiveValue, _SQLPasswd) Then
                    _SQLPasswd = effectiveValue
                    OnPropertyChanged(SQLPasswdPropertyName)
                End If
            End Set
        End Property

        Public Property SQLUser As String
            Get
                Return _SQLUser
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, SQLUserMaxLen)
                If Not String.Equals(effectiveValue, _SQLUser) Then
                    _SQLUser = effectiveValue
                    OnPropertyChanged(SQLUserPropertyName)
                End If
            End Set
        End Property

        Public Property TechnischerPlatz As Boolean
            Get
                Return _TechnischerPlatz
            End Get
            Set(value As Boolean)
                If value <> _TechnischerPlatz Then
                    ' TechnischerPlatz follows the plain Boolean pattern: compare, write, then
                    ' notify with TechnischerPlatzPropertyName.
                    _TechnischerPlatz = value
                    OnPropertyChanged(TechnischerPlatzPropertyName)
                End If
            End Set
        End Property

        Public Property Tel As String
            Get
                Return _Tel
            End Get
            Set(value As String)
                Dim effectiveValue As String = Left(value, TelMaxLen)
                If Not String.Equals(effectiveValue, _Tel) Then
                    _Tel = effectiveValue
                    OnPropertyChanged(TelPropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht1 As Boolean
            Get
                Return _ZusatzRecht1
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht1 Then
                    _ZusatzRecht1 = value
                    OnPropertyChanged(ZusatzRecht1PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht10 As Boolean
            Get
                Return _ZusatzRecht10
            End Get
            Set(value As Boolean)
                ' This block sits between ZusatzRecht1 and ZusatzRecht2 because the members follow
                ' text sort order. Its position in the file has no effect.
                If value <> _ZusatzRecht10 Then
                    _ZusatzRecht10 = value
                    OnPropertyChanged(ZusatzRecht10PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht2 As Boolean
            Get
                Return _ZusatzRecht2
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht2 Then
                    _ZusatzRecht2 = value
                    OnPropertyChanged(ZusatzRecht2PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht3 As Boolean
            Get
                Return _ZusatzRecht3
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht3 Then
                    _ZusatzRecht3 = value
                    OnPropertyChanged(ZusatzRecht3PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht4 As Boolean
            Get
                Return _ZusatzRecht4
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht4 Then
                    _ZusatzRecht4 = value
                    OnPropertyChanged(ZusatzRecht4PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht5 As Boolean
            Get
                Return _ZusatzRecht5
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht5 Then
                    _ZusatzRecht5 = value
                    OnPropertyChanged(ZusatzRecht5PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht6 As Boolean
            Get
                Return _ZusatzRecht6
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht6 Then
                    _ZusatzRecht6 = value
                    OnPropertyChanged(ZusatzRecht6PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht7 As Boolean
            Get
                Return _ZusatzRecht7
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht7 Then
                    _ZusatzRecht7 = value
                    OnPropertyChanged(ZusatzRecht7PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht8 As Boolean
            Get
                Return _ZusatzRecht8
            End Get
            Set(value As Boolean)
                If value <> _ZusatzRecht8 Then
                    _ZusatzRecht8 = value
                    OnPropertyChanged(ZusatzRecht8PropertyName)
                End If
            End Set
        End Property

        Public Property ZusatzRecht9 As Boolean
            Get
                Return _ZusatzRecht9
            End Get
            Set(value As Boolean)
                ' This is the last of the ten ZusatzRecht flags. All ten use the same Boolean
                ' pattern with no numbering logic, so the class offers no indexed access to them.
                If value <> _ZusatzRecht9 Then
                    _ZusatzRecht9 = value
                    OnPropertyChanged(ZusatzRecht9PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Builds a fresh instance with a With initializer, which runs each listed setter in order
        ''' after the parameterless constructor. Every value therefore passes through the same
        ''' truncation and change checks as any other assignment. Every Boolean property of the
        ''' class appears in the list set to True, and Nummer becomes SUPERVISOR_PID. RecordNr and
        ''' the text fields other than Name, Passwd and MitarbeiterNr keep their initial values.
        ''' Each call returns a new, independent object.
        ''' </summary>
        Public Shared Function CreateSupervisor() As VelvelorPasswd
            ' Trace: "Supervisor" has 10 characters, under NameMaxLen of 50, so it is stored
            ' whole. Nummer goes from 0 to 999 and notifies, and each flag goes from False to True
            ' and notifies once. The final MitarbeiterNr = Nothing becomes "" through Left, which
            ' equals the initial field, so it leaves the field unchanged and raises nothing.
            Return New VelvelorPasswd() With {.Name = "Supervisor",
                                             .Nummer = SUPERVISOR_PID,
                                             .Passwd = SUPERVISOR_PASSWD,
                                             .BenutzEinf = True,
                                             .AndereBenutzÄndern = True,
                                             .FirmaEinf = True,
                                             .FirmaLösch = True,
                                             .KonfigÄndern = True,
                                             .Login = True,
                                             .Lohndaten = True,
                                             .ArtLeistÄndern = True,
                                             .AufrufFirmendaten = True,
                                             .AufrufKunden = True,
                                             .AufrufLieferanten = True,
                                             .AufrufArchitekten = True,
                                             .AufrufInteressenten = True,
                                             .AufrufAdressen = True,
                                             .AufrufArtikel = True,
                                             .AufrufLeistungen = True,
                                             .AufrufLV = True,
                                             .AufrufSVSatz = True,
                                             .AufrufStammdaten = True,
                                             .AufrufProjekt = True,
                                             .AufrufReparatur = True,
                                             .AufrufNachkalk = True,
                                             .AufrufStatistik = True,
                                             .AufrufLager = True,
                                             .AufrufInventur = True,
                                             .AufrufBestellung = True,
                                             .AufrufText = True,
                                             .AufrufPlaner = True,
                                             .AufrufABI = True,
                                             .AufrufOP = True,
                                             .AufrufCAD = True,
                                             .AufrufTätigkeiten = True,
                                             .AufrufKonfiguration = True,
                                             .AufrufMitarbeiter = True,
                                             .AufrufMitarbeiterEinsehen = True,
                                             .AufrufFormulardesigner = True,
                                             .ZusatzRecht1 = True,
                                             .ZusatzRecht2 = True,
                                             .ZusatzRecht3 = True,
                                             .ZusatzRecht4 = True,
                                             .ZusatzRecht5 = True,
                                             .ZusatzRecht6 = True,
                                             .ZusatzRecht7 = True,
                                             .ZusatzRecht8 = True,
                                             .ZusatzRecht9 = True,
                                             .ZusatzRecht10 = True,
                                             .TechnischerPlatz = True,
                                             .ArtLeistAusFirmen = True,
                                             .AufrufChefInfoSystem = True,
                                             .AufrufGoBD = True,
                                             .AufrufWinArchivDMS = True,
                                             .AufrufWinArchivDMSMitarbeiter = True,
                                             .MitarbeiterNr = Nothing
                                             }
        End Function

    End Class

End Namespace
