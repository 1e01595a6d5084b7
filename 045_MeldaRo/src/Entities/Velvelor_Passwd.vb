' Holds one user record: contact data, SQL login fields, a password, bookkeeping text and a long
' set of Boolean permission flags, and reports each change to listeners. Every property setter
' takes the same path. String values have Nothing replaced by an empty string and are cut to a
' fixed length. The result is compared with the backing field, and only when it differs is the
' field overwritten and the inherited OnPropertyChanged called with that property's name constant,
' so assigning an equal value raises no notification. CreateSupervisor builds an instance through
' these same setters and switches every Boolean flag on.
Imports MeldaRo.Common.Classes

Namespace Entities

    ''' <summary>
    ''' Each setter depends on the inherited OnPropertyChanged. The class declares no constructor,
    ''' so the implicit parameterless one applies; it is the one CreateSupervisor's object
    ''' initializer uses before running the setters.
    ''' </summary>
    Public Class Velvelor_Passwd
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Public, so other code can read it. Inside this class it is used only by
        ''' CreateSupervisor, which stores it in Nummer through the Integer setter.
        ''' </summary>
        Public Const SUPERVISOR_PID As Integer = 999

        ''' <summary>
        ''' Private and read only by CreateSupervisor, which passes it through the Passwd setter. It
        ''' is therefore subject to the same 10-character cut as any other value given to Passwd.
        ''' </summary>
        Private Const SUPERVISOR_PASSWD As String = ""

        ''' <summary>
        ''' Describes the limit the Abteilung1 setter enforces, but that setter uses its own literal
        ''' 50 rather than this constant. Changing the constant alone leaves the stored length
        ''' unchanged; the same holds for every MaxLen constant below except MareonPNMaxLen and
        ''' ProjektgruppeMaxLen.
        ''' </summary>
        Public Const Abteilung1MaxLen As Integer = 50
        ''' <summary>
        ''' The exact text handed to OnPropertyChanged by the Abteilung1 setter. Each property below
        ''' is paired with such a constant, spelled the same as the property itself, including the
        ''' umlauts used in several names.
        ''' </summary>
        Public Const Abteilung1PropertyName As String = "Abteilung1"
        ''' <summary>
        ''' Starts as an empty string, and the setter turns Nothing into an empty string. So this
        ''' field, like every String backing field here, never holds Nothing and callers can use the
        ''' getter's result without a null check.
        ''' </summary>
        Private _Abteilung1 As String = ""

        ''' <summary>
        ''' Cut length for Abteilung2, again repeated as a literal 50 inside its setter.
        ''' </summary>
        Public Const Abteilung2MaxLen As Integer = 50
        Public Const Abteilung2PropertyName As String = "Abteilung2"
        Private _Abteilung2 As String = ""

        ''' <summary>
        ''' Cut length for Abteilung3; the setter's literal matches it, so a 51-character value
        ''' keeps only its first 50 characters.
        ''' </summary>
        Public Const Abteilung3MaxLen As Integer = 50
        Public Const Abteilung3PropertyName As String = "Abteilung3"
        Private _Abteilung3 As String = ""

        ''' <summary>
        ''' Boolean flags have no MaxLen constant because their setters only compare and store. The
        ''' field's False default is what a new instance reports until a setter changes it.
        ''' </summary>
        Public Const AndereBenutzÄndernPropertyName As String = "AndereBenutzÄndern"
        Private _AndereBenutzÄndern As Boolean = False

        ''' <summary>
        ''' AngelegtWann is held as text of at most 10 characters, not as a date type. Whatever
        ''' string the caller supplies is stored as-is after the cut, with no parsing or format
        ''' check.
        ''' </summary>
        Public Const AngelegtWannMaxLen As Integer = 10
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        Private _AngelegtWann As String = ""

        ''' <summary>
        ''' AngelegtWer is limited to 50 characters, the same limit as GeändertWer.
        ''' </summary>
        Public Const AngelegtWerMaxLen As Integer = 50
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        Private _AngelegtWer As String = ""

        ''' <summary>
        ''' ArtLeistÄndern is one of the eight non-Aufruf flags that CreateSupervisor sets before
        ''' the Aufruf group.
        ''' </summary>
        Public Const ArtLeistÄndernPropertyName As String = "ArtLeistÄndern"
        Private _ArtLeistÄndern As Boolean = False

        ''' <summary>
        ''' ArtLeistAusFirmen is the last flag CreateSupervisor sets, after TechnischerPlatz.
        ''' </summary>
        Public Const ArtLeistAusFirmenPropertyName As String = "ArtLeistAusFirmen"
        Private _ArtLeistAusFirmen As Boolean = False

        ''' <summary>
        ''' First of the 28 Aufruf flags, all declared with the same pattern. CreateSupervisor sets
        ''' them in its own order, not in this alphabetical declaration order.
        ''' </summary>
        Public Const AufrufABIPropertyName As String = "AufrufABI"
        Private _AufrufABI As Boolean = False

        Public Const AufrufAdressenPropertyName As String = "AufrufAdressen"
        Private _AufrufAdressen As Boolean = False

        Public Const AufrufArchitektenPropertyName As String = "AufrufArchitekten"
        Private _AufrufArchitekten As Boolean = False

        Public Const AufrufArtikelPropertyName As String = "AufrufArtikel"
        Private _AufrufArtikel As Boolean = False

        Public Const AufrufBestellungPropertyName As String = "AufrufBestellung"
        Private _AufrufBestellung As Boolean = False

        Public Const AufrufCADPropertyName As String = "AufrufCAD"
        Private _AufrufCAD As Boolean = False

        Public Const AufrufFirmendatenPropertyName As String = "AufrufFirmendaten"
        Private _AufrufFirmendaten As Boolean = False

        Public Const AufrufFormulardesignerPropertyName As String = "AufrufFormulardesigner"
        Private _AufrufFormulardesigner As Boolean = False

        Public Const AufrufInteressentenPropertyName As String = "AufrufInteressenten"
        Private _AufrufInteressenten As Boolean = False

        Public Const AufrufInventurPropertyName As String = "AufrufInventur"
        Private _AufrufInventur As Boolean = False

        Public Const AufrufKonfigurationPropertyName As String = "AufrufKonfiguration"
        Private _AufrufKonfiguration As Boolean = False

        Public Const AufrufKundenPropertyName As String = "AufrufKunden"
        Private _AufrufKunden As Boolean = False

        Public Const AufrufLagerPropertyName As String = "AufrufLager"
        Private _AufrufLager As Boolean = False

        Public Const AufrufLeistungenPropertyName As String = "AufrufLeistungen"
        Private _AufrufLeistungen As Boolean = False

        Public Const AufrufLieferantenPropertyName As String = "AufrufLieferanten"
        Private _AufrufLieferanten As Boolean = False

        Public Const AufrufLVPropertyName As String = "AufrufLV"
        Private _AufrufLV As Boolean = False

        ''' <summary>
        ''' AufrufMitarbeiter and AufrufMitarbeiterEinsehen are separate fields with separate
        ''' notifications. Setting one never changes the other.
        ''' </summary>
        Public Const AufrufMitarbeiterPropertyName As String = "AufrufMitarbeiter"
        Private _AufrufMitarbeiter As Boolean = False

        Public Const AufrufMitarbeiterEinsehenPropertyName As String = "AufrufMitarbeiterEinsehen"
        Private _AufrufMitarbeiterEinsehen As Boolean = False

        Public Const AufrufNachkalkPropertyName As String = "AufrufNachkalk"
        Private _AufrufNachkalk As Boolean = False

        Public Const AufrufOPPropertyName As String = "AufrufOP"
        Private _AufrufOP As Boolean = False

        Public Const AufrufPlanerPropertyName As String = "AufrufPlaner"
        Private _AufrufPlaner As Boolean = False

        Public Const AufrufProjektPropertyName As String = "AufrufProjekt"
        Private _AufrufProjekt As Boolean = False

        Public Const AufrufReparaturPropertyName As String = "AufrufReparatur"
        Private _AufrufReparatur As Boolean = False

        Public Const AufrufStammdatenPropertyName As String = "AufrufStammdaten"
        Private _AufrufStammdaten As Boolean = False

        Public Const AufrufStatistikPropertyName As String = "AufrufStatistik"
        Private _AufrufStatistik As Boolean = False

        Public Const AufrufSVSatzPropertyName As String = "AufrufSVSatz"
        Private _AufrufSVSatz As Boolean = False

        Public Const AufrufTätigkeitenPropertyName As String = "AufrufTätigkeiten"
        Private _AufrufTätigkeiten As Boolean = False

        Public Const AufrufTextPropertyName As String = "AufrufText"
        Private _AufrufText As Boolean = False

        Public Const BenutzEinfPropertyName As String = "BenutzEinf"
        Private _BenutzEinf As Boolean = False

        ''' <summary>
        ''' eMail is cut like any other text. An address longer than 50 characters is stored as its
        ''' first 50 characters, with no format check.
        ''' </summary>
        Public Const eMailMaxLen As Integer = 50
        Public Const eMailPropertyName As String = "eMail"
        Private _eMail As String = ""

        Public Const FaxMaxLen As Integer = 50
        Public Const FaxPropertyName As String = "Fax"
        Private _Fax As String = ""

        ''' <summary>
        ''' FIBUKonto is text, not a number, and is limited to 10 characters. Leading zeros or
        ''' letters in the value are kept as given.
        ''' </summary>
        Public Const FIBUKontoMaxLen As Integer = 10
        Public Const FIBUKontoPropertyName As String = "FIBUKonto"
        Private _FIBUKonto As String = ""

        Public Const FirmaEinfPropertyName As String = "FirmaEinf"
        Private _FirmaEinf As Boolean = False

        Public Const FirmaLöschPropertyName As String = "FirmaLösch"
        Private _FirmaLösch As Boolean = False

        ''' <summary>
        ''' GeändertWann follows the same 10-character text rule as AngelegtWann.
        ''' </summary>
        Public Const GeändertWannMaxLen As Integer = 10
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        Private _GeändertWann As String = ""

        Public Const GeändertWerMaxLen As Integer = 50
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        Private _GeändertWer As String = ""

        Public Const HandyMaxLen As Integer = 50
        Public Const HandyPropertyName As String = "Handy"
        Private _Handy As String = ""

        Public Const HomepageMaxLen As Integer = 50
        Public Const HomepagePropertyName As String = "Homepage"
        Private _Homepage As String = ""

        Public Const KonfigÄndernPropertyName As String = "KonfigÄndern"
        Private _KonfigÄndern As Boolean = False

        ''' <summary>
        ''' Kurzzeichen is limited to 10 characters, as are AngelegtWann, GeändertWann, FIBUKonto
        ''' and Passwd.
        ''' </summary>
        Public Const KurzzeichenMaxLen As Integer = 10
        Public Const KurzzeichenPropertyName As String = "Kurzzeichen"
        Private _Kurzzeichen As String = ""

        ''' <summary>
        ''' Login is an ordinary Boolean flag with the same compare-then-notify setter as the
        ''' permission flags.
        ''' </summary>
        Public Const LoginPropertyName As String = "Login"
        Private _Login As Boolean = False

        Public Const LohndatenPropertyName As String = "Lohndaten"
        Private _Lohndaten As Boolean = False

        ''' <summary>
        ''' One of only two limits that the setter reads from the constant itself, so editing this
        ''' value changes how much of a MareonPN value is kept.
        ''' </summary>
        Public Const MareonPNMaxLen As Integer = 20
        Public Const MareonPNPropertyName As String = "MareonPN"
        Private _MareonPN As String = ""

        Public Const NameMaxLen As Integer = 50
        Public Const NamePropertyName As String = "Name"
        Private _Name As String = ""

        ''' <summary>
        ''' Integer with default 0. CreateSupervisor sets it to SUPERVISOR_PID; no setter here
        ''' checks its range.
        ''' </summary>
        Public Const NummerPropertyName As String = "Nummer"
        Private _Nummer As Integer = 0

        ''' <summary>
        ''' Passwd keeps at most 10 characters. A longer input is cut without any error, so the
        ''' caller gets no signal that characters were dropped.
        ''' </summary>
        Public Const PasswdMaxLen As Integer = 10
        Public Const PasswdPropertyName As String = "Passwd"
        Private _Passwd As String = ""

        ''' <summary>
        ''' At 100 characters this is the longest text limit in the class, and the Projektgruppe
        ''' setter reads this constant directly.
        ''' </summary>
        Public Const ProjektgruppeMaxLen As Integer = 100
        Public Const ProjektgruppePropertyName As String = "Projektgruppe"
        Private _Projektgruppe As String = ""

        ''' <summary>
        ''' RecordNr is never assigned by CreateSupervisor, so a supervisor instance keeps 0 here.
        ''' </summary>
        Public Const RecordNrPropertyName As String = "RecordNr"
        Private _RecordNr As Integer = 0

        ''' <summary>
        ''' SQLPasswd has a 50-character limit, separate from the 10-character limit on Passwd.
        ''' </summary>
        Public Const SQLPasswdMaxLen As Integer = 50
        Public Const SQLPasswdPropertyName As String = "SQLPasswd"
        Private _SQLPasswd As String = ""

        ''' <summary>
        ''' SQLUser has a 50-character limit; CreateSupervisor leaves it empty.
        ''' </summary>
        Public Const SQLUserMaxLen As Integer = 50
        Public Const SQLUserPropertyName As String = "SQLUser"
        Private _SQLUser As String = ""

        ''' <summary>
        ''' TechnischerPlatz is a Boolean flag that CreateSupervisor sets after ZusatzRecht10.
        ''' </summary>
        Public Const TechnischerPlatzPropertyName As String = "TechnischerPlatz"
        Private _TechnischerPlatz As Boolean = False

        Public Const TelMaxLen As Integer = 50
        Public Const TelPropertyName As String = "Tel"
        Private _Tel As String = ""

        ''' <summary>
        ''' ZusatzRecht1 to ZusatzRecht10 are ten independent flags. Here ZusatzRecht10 is declared
        ''' right after ZusatzRecht1 in text order; declaration order has no effect on behaviour,
        ''' and CreateSupervisor sets them 1 to 10 in numeric order.
        ''' </summary>
        Public Const ZusatzRecht1PropertyName As String = "ZusatzRecht1"
        Private _ZusatzRecht1 As Boolean = False

        Public Const ZusatzRecht10PropertyName As String = "ZusatzRecht10"
        Private _ZusatzRecht10 As Boolean = False

        Public Const ZusatzRecht2PropertyName As String = "ZusatzRecht2"
        Private _ZusatzRecht2 As Boolean = False

        Public Const ZusatzRecht3PropertyName As String = "ZusatzRecht3"
        Private _ZusatzRecht3 As Boolean = False

        Public Const ZusatzRecht4PropertyName As String = "ZusatzRecht4"
        Private _ZusatzRecht4 As Boolean = False

        Public Const ZusatzRecht5PropertyName As String = "ZusatzRecht5"
        Private _ZusatzRecht5 As Boolean = False

        Public Const ZusatzRecht6PropertyName As String = "ZusatzRecht6"
        Private _ZusatzRecht6 As Boolean = False

        Public Const ZusatzRecht7PropertyName As String = "ZusatzRecht7"
        Private _ZusatzRecht7 As Boolean = False

        Public Const ZusatzRecht8PropertyName As String = "ZusatzRecht8"
        Private _ZusatzRecht8 As Boolean = False

        Public Const ZusatzRecht9PropertyName As String = "ZusatzRecht9"
        Private _ZusatzRecht9 As Boolean = False


        ''' <summary>
        ''' The string setters here share one algorithm: replace Nothing with an empty string, keep
        ''' at most the first N characters, return early if the result already equals the field,
        ''' otherwise store it and notify.
        ''' </summary>
        Public Property Abteilung1 As String
            Get
                Return _Abteilung1
            End Get
            Set(value As String)
                ' If(value IsNot Nothing, value, "") maps Nothing to an empty string before Left
                ' runs. Left returns the whole string when it is shorter than the limit, so "ABC"
                ' stays "ABC" while a 60-character text becomes its first 50 characters.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                ' String.Equals is an ordinal, case-sensitive comparison of the already cut value.
                ' Assigning a 60-character text whose first 50 characters match the stored value
                ' therefore returns here and raises no notification.
                If String.Equals(changed, _Abteilung1) Then Return

                ' The field is written before OnPropertyChanged runs, so any handler that reads
                ' Abteilung1 during the notification already sees the new value.
                _Abteilung1 = changed
                OnPropertyChanged(Abteilung1PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Same shape as Abteilung1 with its own field and name constant. Copying a setter to make
        ''' a new one requires changing both the field and the constant, or the wrong property would
        ''' be updated or reported.
        ''' </summary>
        Public Property Abteilung2 As String
            Get
                Return _Abteilung2
            End Get
            Set(value As String)
                ' Example: Nothing becomes "", and if the field already holds "" the next line
                ' returns, so clearing an empty Abteilung2 is silent.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Abteilung2) Then Return

                _Abteilung2 = changed
                OnPropertyChanged(Abteilung2PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Third department text, with the same 50-character cut and empty-string default.
        ''' </summary>
        Public Property Abteilung3 As String
            Get
                Return _Abteilung3
            End Get
            Set(value As String)
                ' A value of exactly 50 characters passes through Left unchanged; only a 51st
                ' character and beyond are dropped.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Abteilung3) Then Return

                _Abteilung3 = changed
                OnPropertyChanged(Abteilung3PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The Boolean setters call the shared two-argument Equals, which compares the boxed
        ''' values. The field is written and OnPropertyChanged raised only when the new value
        ''' differs from the stored one.
        ''' </summary>
        Public Property AndereBenutzÄndern As Boolean
            Get
                Return _AndereBenutzÄndern
            End Get
            Set(value As Boolean)
                ' Assigning True twice raises one notification: the first call changes the field
                ' from False, and the second finds Equals true and does nothing.
                If Not Equals(_AndereBenutzÄndern, value) Then
                    _AndereBenutzÄndern = value
                    OnPropertyChanged(AndereBenutzÄndernPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AngelegtWann uses the same string algorithm, but with a 10-character cut.
        ''' </summary>
        Public Property AngelegtWann As String
            Get
                Return _AngelegtWann
            End Get
            Set(value As String)
                ' Example: "ABCDEFGHIJKL" is stored as "ABCDEFGHIJ". A later assignment of
                ' "ABCDEFGHIJXYZ" cuts to the same ten characters, matches, and raises no
                ' notification.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 10)
                If String.Equals(changed, _AngelegtWann) Then Return

                _AngelegtWann = changed
                OnPropertyChanged(AngelegtWannPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' AngelegtWer is stored with the 50-character cut; no other field is updated alongside it.
        ''' </summary>
        Public Property AngelegtWer As String
            Get
                Return _AngelegtWer
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _AngelegtWer) Then Return

                _AngelegtWer = changed
                OnPropertyChanged(AngelegtWerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' ArtLeistÄndern uses the same compare-then-notify rule as every Boolean property here.
        ''' </summary>
        Public Property ArtLeistÄndern As Boolean
            Get
                Return _ArtLeistÄndern
            End Get
            Set(value As Boolean)
                If Not Equals(_ArtLeistÄndern, value) Then
                    _ArtLeistÄndern = value
                    OnPropertyChanged(ArtLeistÄndernPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ArtLeistAusFirmen is independent of ArtLeistÄndern; setting one never touches the other.
        ''' </summary>
        Public Property ArtLeistAusFirmen As Boolean
            Get
                Return _ArtLeistAusFirmen
            End Get
            Set(value As Boolean)
                If Not Equals(_ArtLeistAusFirmen, value) Then
                    _ArtLeistAusFirmen = value
                    OnPropertyChanged(ArtLeistAusFirmenPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AufrufABI begins the block of Aufruf flags; all 28 use identical setter logic.
        ''' </summary>
        Public Property AufrufABI As Boolean
            Get
                Return _AufrufABI
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufABI, value) Then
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
                If Not Equals(_AufrufAdressen, value) Then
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
                If Not Equals(_AufrufArchitekten, value) Then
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
                If Not Equals(_AufrufArtikel, value) Then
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
                If Not Equals(_AufrufBestellung, value) Then
                    _AufrufBestellung = value
                    OnPropertyChanged(AufrufBestellungPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AufrufCAD notifies only on a real change from False to True or True to False.
        ''' </summary>
        Public Property AufrufCAD As Boolean
            Get
                Return _AufrufCAD
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufCAD, value) Then
                    _AufrufCAD = value
                    OnPropertyChanged(AufrufCADPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufFirmendaten As Boolean
            Get
                Return _AufrufFirmendaten
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufFirmendaten, value) Then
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
                If Not Equals(_AufrufFormulardesigner, value) Then
                    _AufrufFormulardesigner = value
                    OnPropertyChanged(AufrufFormulardesignerPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufInteressenten As Boolean
            Get
                Return _AufrufInteressenten
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufInteressenten, value) Then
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
                If Not Equals(_AufrufInventur, value) Then
                    _AufrufInventur = value
                    OnPropertyChanged(AufrufInventurPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AufrufKonfiguration and KonfigÄndern are separate flags, each with its own field and
        ''' notification.
        ''' </summary>
        Public Property AufrufKonfiguration As Boolean
            Get
                Return _AufrufKonfiguration
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufKonfiguration, value) Then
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
                If Not Equals(_AufrufKunden, value) Then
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
                If Not Equals(_AufrufLager, value) Then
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
                If Not Equals(_AufrufLeistungen, value) Then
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
                If Not Equals(_AufrufLieferanten, value) Then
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
                If Not Equals(_AufrufLV, value) Then
                    _AufrufLV = value
                    OnPropertyChanged(AufrufLVPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AufrufMitarbeiter does not set AufrufMitarbeiterEinsehen; any link between them must
        ''' come from the caller.
        ''' </summary>
        Public Property AufrufMitarbeiter As Boolean
            Get
                Return _AufrufMitarbeiter
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufMitarbeiter, value) Then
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
                If Not Equals(_AufrufMitarbeiterEinsehen, value) Then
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
                If Not Equals(_AufrufNachkalk, value) Then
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
                If Not Equals(_AufrufOP, value) Then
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
                If Not Equals(_AufrufPlaner, value) Then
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
                If Not Equals(_AufrufProjekt, value) Then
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
                If Not Equals(_AufrufReparatur, value) Then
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
                If Not Equals(_AufrufStammdaten, value) Then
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
                If Not Equals(_AufrufStatistik, value) Then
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
                If Not Equals(_AufrufSVSatz, value) Then
                    _AufrufSVSatz = value
                    OnPropertyChanged(AufrufSVSatzPropertyName)
                End If
            End Set
        End Property

        Public Property AufrufTätigkeiten As Boolean
            Get
                Return _AufrufTätigkeiten
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufTätigkeiten, value) Then
                    _AufrufTätigkeiten = value
                    OnPropertyChanged(AufrufTätigkeitenPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' AufrufText is the alphabetically last Aufruf flag, and its setter is the same as the
        ''' others.
        ''' </summary>
        Public Property AufrufText As Boolean
            Get
                Return _AufrufText
            End Get
            Set(value As Boolean)
                If Not Equals(_AufrufText, value) Then
                    _AufrufText = value
                    OnPropertyChanged(AufrufTextPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' BenutzEinf and AndereBenutzÄndern are separate flags; CreateSupervisor sets both.
        ''' </summary>
        Public Property BenutzEinf As Boolean
            Get
                Return _BenutzEinf
            End Get
            Set(value As Boolean)
                If Not Equals(_BenutzEinf, value) Then
                    _BenutzEinf = value
                    OnPropertyChanged(BenutzEinfPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' eMail uses the 50-character cut and the case-sensitive comparison. Changing only letter
        ''' case, as from "a@b" to "A@B", counts as a change and notifies.
        ''' </summary>
        Public Property eMail As String
            Get
                Return _eMail
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _eMail) Then Return

                _eMail = changed
                OnPropertyChanged(eMailPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Fax is stored as free text with the 50-character cut.
        ''' </summary>
        Public Property Fax As String
            Get
                Return _Fax
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Fax) Then Return

                _Fax = changed
                OnPropertyChanged(FaxPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' FIBUKonto is cut to 10 characters, so an 11-character value loses its last character.
        ''' </summary>
        Public Property FIBUKonto As String
            Get
                Return _FIBUKonto
            End Get
            Set(value As String)
                ' The literal 10 here matches FIBUKontoMaxLen; the two are not linked in code.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 10)
                If String.Equals(changed, _FIBUKonto) Then Return

                _FIBUKonto = changed
                OnPropertyChanged(FIBUKontoPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' FirmaEinf and FirmaLösch are independent; enabling one leaves the other as it was.
        ''' </summary>
        Public Property FirmaEinf As Boolean
            Get
                Return _FirmaEinf
            End Get
            Set(value As Boolean)
                If Not Equals(_FirmaEinf, value) Then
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
                If Not Equals(_FirmaLösch, value) Then
                    _FirmaLösch = value
                    OnPropertyChanged(FirmaLöschPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' GeändertWann is not updated automatically when other properties change. It changes only
        ''' when a caller assigns it.
        ''' </summary>
        Public Property GeändertWann As String
            Get
                Return _GeändertWann
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 10)
                If String.Equals(changed, _GeändertWann) Then Return

                _GeändertWann = changed
                OnPropertyChanged(GeändertWannPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' GeändertWer is kept separate from AngelegtWer, with the same 50-character limit.
        ''' </summary>
        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _GeändertWer) Then Return

                _GeändertWer = changed
                OnPropertyChanged(GeändertWerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Handy is stored with the 50-character cut, like Tel and Fax.
        ''' </summary>
        Public Property Handy As String
            Get
                Return _Handy
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Handy) Then Return

                _Handy = changed
                OnPropertyChanged(HandyPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Homepage is plain text up to 50 characters, with no URL validation.
        ''' </summary>
        Public Property Homepage As String
            Get
                Return _Homepage
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Homepage) Then Return

                _Homepage = changed
                OnPropertyChanged(HomepagePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' KonfigÄndern is set True by CreateSupervisor together with the other management flags.
        ''' </summary>
        Public Property KonfigÄndern As Boolean
            Get
                Return _KonfigÄndern
            End Get
            Set(value As Boolean)
                If Not Equals(_KonfigÄndern, value) Then
                    _KonfigÄndern = value
                    OnPropertyChanged(KonfigÄndernPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Kurzzeichen keeps at most 10 characters; whitespace is not trimmed, so a trailing space
        ''' counts toward the limit and toward equality.
        ''' </summary>
        Public Property Kurzzeichen As String
            Get
                Return _Kurzzeichen
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 10)
                If String.Equals(changed, _Kurzzeichen) Then Return

                _Kurzzeichen = changed
                OnPropertyChanged(KurzzeichenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Login behaves like the other flags: it is stored and notified only on change.
        ''' </summary>
        Public Property Login As Boolean
            Get
                Return _Login
            End Get
            Set(value As Boolean)
                If Not Equals(_Login, value) Then
                    _Login = value
                    OnPropertyChanged(LoginPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lohndaten follows the same Boolean setter logic.
        ''' </summary>
        Public Property Lohndaten As Boolean
            Get
                Return _Lohndaten
            End Get
            Set(value As Boolean)
                If Not Equals(_Lohndaten, value) Then
                    _Lohndaten = value
                    OnPropertyChanged(LohndatenPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' MareonPN is the only 20-character field.
        ''' </summary>
        Public Property MareonPN As String
            Get
                Return _MareonPN
            End Get
            Set(value As String)
                ' This setter reads MareonPNMaxLen rather than a literal, so a 25-character input
                ' keeps its first 20 characters and changes follow the constant automatically.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), MareonPNMaxLen)
                If String.Equals(changed, _MareonPN) Then Return

                _MareonPN = changed
                OnPropertyChanged(MareonPNPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name uses the 50-character cut. CreateSupervisor's value is well below that limit, so it
        ''' is stored unchanged.
        ''' </summary>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Name) Then Return

                _Name = changed
                OnPropertyChanged(NamePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Integer setter with no bounds check, so zero, negative numbers and SUPERVISOR_PID are
        ''' all accepted. Only equality decides whether a notification is raised.
        ''' </summary>
        Public Property Nummer As Integer
            Get
                Return _Nummer
            End Get
            Set(value As Integer)
                If Not Equals(_Nummer, value) Then
                    _Nummer = value
                    OnPropertyChanged(NummerPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Passwd is held as plain text in the field, and the getter returns it as stored.
        ''' </summary>
        Public Property Passwd As String
            Get
                Return _Passwd
            End Get
            Set(value As String)
                ' Example: "abcdefghijkl" is stored as "abcdefghij". Afterwards "abcdefghijXX"
                ' cuts to the same value and is ignored, while "ABCDEFGHIJ" differs by case and is
                ' stored.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 10)
                If String.Equals(changed, _Passwd) Then Return

                _Passwd = changed
                OnPropertyChanged(PasswdPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Projektgruppe allows up to 100 characters.
        ''' </summary>
        Public Property Projektgruppe As String
            Get
                Return _Projektgruppe
            End Get
            Set(value As String)
                ' This setter reads ProjektgruppeMaxLen instead of a literal, so editing that
                ' constant changes the cut directly.
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), ProjektgruppeMaxLen)
                If String.Equals(changed, _Projektgruppe) Then Return

                _Projektgruppe = changed
                OnPropertyChanged(ProjektgruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' RecordNr uses the same Integer setter rule as Nummer and is not given a value by
        ''' CreateSupervisor.
        ''' </summary>
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                If Not Equals(_RecordNr, value) Then
                    _RecordNr = value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' SQLPasswd is stored as text up to 50 characters; this class does not use it for anything
        ''' itself.
        ''' </summary>
        Public Property SQLPasswd As String
            Get
                Return _SQLPasswd
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _SQLPasswd) Then Return

                _SQLPasswd = changed
                OnPropertyChanged(SQLPasswdPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' SQLUser has the same 50-character cut and the same silent return when the value is
        ''' unchanged.
        ''' </summary>
        Public Property SQLUser As String
            Get
                Return _SQLUser
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _SQLUser) Then Return

                _SQLUser = changed
                OnPropertyChanged(SQLUserPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' TechnischerPlatz is one of the flags CreateSupervisor sets after the ZusatzRecht group.
        ''' </summary>
        Public Property TechnischerPlatz As Boolean
            Get
                Return _TechnischerPlatz
            End Get
            Set(value As Boolean)
                If Not Equals(_TechnischerPlatz, value) Then
                    _TechnischerPlatz = value
                    OnPropertyChanged(TechnischerPlatzPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Tel follows the string algorithm with a 50-character limit.
        ''' </summary>
        Public Property Tel As String
            Get
                Return _Tel
            End Get
            Set(value As String)
                Dim changed As String = Left(If(value IsNot Nothing, value, ""), 50)
                If String.Equals(changed, _Tel) Then Return

                _Tel = changed
                OnPropertyChanged(TelPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' ZusatzRecht1 to ZusatzRecht10 share identical setter logic and differ only in field and
        ''' name constant.
        ''' </summary>
        Public Property ZusatzRecht1 As Boolean
            Get
                Return _ZusatzRecht1
            End Get
            Set(value As Boolean)
                If Not Equals(_ZusatzRecht1, value) Then
                    _ZusatzRecht1 = value
                    OnPropertyChanged(ZusatzRecht1PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ZusatzRecht10 appears after ZusatzRecht1 in the file's text order, but it behaves like
        ''' any other flag.
        ''' </summary>
        Public Property ZusatzRecht10 As Boolean
            Get
                Return _ZusatzRecht10
            End Get
            Set(value As Boolean)
                If Not Equals(_ZusatzRecht10, value) Then
                    _ZusatzRecht10 = value
                    OnPropertyChanged(ZusatzRecht10PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ZusatzRecht2 starts False like every flag and changes only through this setter.
        ''' </summary>
        Public Property ZusatzRecht2 As Boolean
            Get
                Return _ZusatzRecht2
            End Get
            Set(value As Boolean)
                If Not Equals(_ZusatzRecht2, value) Then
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
                If Not Equals(_ZusatzRecht3, value) Then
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
                If Not Equals(_ZusatzRecht4, value) Then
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
                If Not Equals(_ZusatzRecht5, value) Then
                    _ZusatzRecht5 = value
                    OnPropertyChanged(ZusatzRecht5PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ZusatzRecht6 notifies under its own name constant, so a listener can tell it apart from
        ''' the other nine ZusatzRecht flags.
        ''' </summary>
        Public Property ZusatzRecht6 As Boolean
            Get
                Return _ZusatzRecht6
            End Get
            Set(value As Boolean)
                If Not Equals(_ZusatzRecht6, value) Then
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
                If Not Equals(_ZusatzRecht7, value) Then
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
                If Not Equals(_ZusatzRecht8, value) Then
                    _ZusatzRecht8 = value
                    OnPropertyChanged(ZusatzRecht8PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ZusatzRecht9 is the last property in the file. CreateSupervisor sets it before
        ''' ZusatzRecht10.
        ''' </summary>
        Public Property ZusatzRecht9 As Boolean
            Get
                Return _ZusatzRecht9
            End Get
            Set(value As Boolean)
                If Not Equals(_ZusatzRecht9, value) Then
                    _ZusatzRecht9 = value
                    OnPropertyChanged(ZusatzRecht9PropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Erstellt einen Nutzer der alle Rechte besitzt.
        ''' </summary>
        Public Shared Function CreateSupervisor() As Velvelor_Passwd
            ' The object initializer first runs the parameterless constructor, then assigns each
            ' listed property in order through its setter. Every Boolean property in the class is
            ' listed and each changes from False, so each raises a notification, although nothing
            ' can be subscribed yet. A newly added flag stays False for the supervisor unless it
            ' is added to this list. The unlisted text fields keep their empty defaults and
            ' RecordNr stays 0.
            Dim instance As New Velvelor_Passwd() With {
                .Name = "Supervisor",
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
                .ArtLeistAusFirmen = True
            }

            ' Each call builds and returns a new, separate instance, so changes made to one
            ' supervisor object do not affect another.
            Return instance
        End Function

    End Class

End Namespace
