' Defines an observable record made of length-capped text fields, independent Boolean flags and
' two integer fields, with a factory for one preset instance. Each property keeps a private
' backing field and a public name constant. Setters for text first cut the incoming value to that
' property's MaxLen. Every setter then leaves the field alone when the new value equals the stored
' one; otherwise it stores the value and only then calls OnPropertyChanged from
' PropertyChangedBase with the matching name constant. CreateSupervisor builds an instance through
' these same setters, so its values get the same truncation and notification as any caller's.
Imports Common.Classes

Namespace Common.Data.Entities


    ''' <summary>
    ''' Every property follows the same four-step setter pattern, so a listener bound to an instance
    ''' hears about real changes only. Re-assigning an identical value, or one that becomes
    ''' identical after truncation, raises nothing. A new property should copy the pattern in full:
    ''' a name constant, a MaxLen constant for text, a backing field with an explicit default, and a
    ''' setter that normalizes, compares, stores and then notifies, in that order.
    ''' </summary>
    Public Class VelvelorPasswd
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Private, and read only by CreateSupervisor, which passes it through the Passwd setter,
        ''' so it is subject to the PasswdMaxLen cap like any other assigned value.
        ''' </summary>
        Private Const SUPERVISOR_PASSWD As String = ""
        ''' <summary>
        ''' CreateSupervisor copies this value into Nummer. Nummer's setter accepts any Integer and
        ''' does not reserve this one, so another instance can end up with the same number if a
        ''' caller assigns it.
        ''' </summary>
        Public Const SUPERVISOR_PID As Integer = 999

        ''' <summary>
        ''' The string given to OnPropertyChanged for Name; a listener that filters on the property
        ''' name can compare against this constant instead of a literal. If the property is renamed,
        ''' this constant must change with it, or name-based bindings stop matching.
        ''' </summary>
        Public Const NamePropertyName As String = "Name"
        ''' <summary>
        ''' Upper bound used by the setter's Left call: a 60-character input is stored as its first
        ''' 50 characters, while a 50-character or shorter input is stored unchanged.
        ''' </summary>
        Public Const NameMaxLen As Integer = 50
        ''' <summary>
        ''' Starts as an empty string, not Nothing, so the getter of a freshly constructed instance
        ''' already returns a String instance.
        ''' </summary>
        Private _Name As String = ""
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' Left keeps at most NameMaxLen characters from the start of the value and never
                ' pads a shorter one, so the stored text is never longer than the cap.
                Dim strVal As String = Left((value), NameMaxLen)
                ' The comparison uses the truncated value, not the raw input, and String.Equals is
                ' ordinal and case-sensitive. With "Meier" stored, assigning "Meier" returns
                ' early, but "meier" counts as a change. A 70-character input whose first 50
                ' characters match the stored value is also treated as no change.
                If String.Equals(strVal, _Name) Then Return
                ' Assigning before notifying matters: a handler that reads Name inside the
                ' PropertyChanged callback sees the new value, not the old one.
                _Name = strVal
                OnPropertyChanged(NamePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant passed to OnPropertyChanged for Passwd; it must stay equal to the property
        ''' name for name-based listeners.
        ''' </summary>
        Public Const PasswdPropertyName As String = "Passwd"
        ''' <summary>
        ''' Smallest cap among the text fields along with the other 10-character ones. An input of
        ''' "abcdefghijkl" (12 characters) is stored as "abcdefghij", and any later input with the
        ''' same first 10 characters raises no change.
        ''' </summary>
        Public Const PasswdMaxLen As Integer = 10
        Private _Passwd As String = ""
        Public Property Passwd As String
            Get
                Return _Passwd
            End Get
            Set(value As String)
                ' Whatever the caller passes, including the value from SUPERVISOR_PASSWD, is cut
                ' here before it is compared or stored, so the stored text never exceeds
                ' PasswdMaxLen.
                Dim strVal As String = Left((value), PasswdMaxLen)
                ' Case-sensitive ordinal check: "Abc" and "abc" are different values and the
                ' second assignment notifies.
                If String.Equals(strVal, _Passwd) Then Return
                _Passwd = strVal
                OnPropertyChanged(PasswdPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AngelegtWer change notifications.
        ''' </summary>
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        ''' <summary>
        ''' Cap of 50 characters, applied before the equality check in the setter.
        ''' </summary>
        Public Const AngelegtWerMaxLen As Integer = 50
        Private _AngelegtWer As String = ""
        Public Property AngelegtWer As String
            Get
                Return _AngelegtWer
            End Get
            Set(value As String)
                ' Truncation happens before comparison, so the early return at the next line
                ' reflects the stored form, not the raw input.
                Dim strVal As String = Left((value), AngelegtWerMaxLen)
                If String.Equals(strVal, _AngelegtWer) Then Return
                _AngelegtWer = strVal
                OnPropertyChanged(AngelegtWerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AngelegtWann change notifications.
        ''' </summary>
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        ''' <summary>
        ''' AngelegtWann is held as a String with a 10-character cap rather than as a date type. Any
        ''' text is accepted, and a 19-character value keeps only its first 10 characters.
        ''' </summary>
        Public Const AngelegtWannMaxLen As Integer = 10
        Private _AngelegtWann As String = ""
        Public Property AngelegtWann As String
            Get
                Return _AngelegtWann
            End Get
            Set(value As String)
                ' No parsing or format check happens here; the setter only shortens the text to
                ' AngelegtWannMaxLen.
                Dim strVal As String = Left((value), AngelegtWannMaxLen)
                If String.Equals(strVal, _AngelegtWann) Then Return
                _AngelegtWann = strVal
                OnPropertyChanged(AngelegtWannPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for GeändertWer; it follows the same layout and cap as AngelegtWer.
        ''' </summary>
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        ''' <summary>
        ''' Same 50-character cap as AngelegtWerMaxLen.
        ''' </summary>
        Public Const GeändertWerMaxLen As Integer = 50
        Private _GeändertWer As String = ""
        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                ' Cut to GeändertWerMaxLen before the equality test, as in the other text setters.
                Dim strVal As String = Left((value), GeändertWerMaxLen)
                If String.Equals(strVal, _GeändertWer) Then Return
                _GeändertWer = strVal
                OnPropertyChanged(GeändertWerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for GeändertWann; it mirrors AngelegtWann in type and cap.
        ''' </summary>
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        ''' <summary>
        ''' Same 10-character cap as AngelegtWannMaxLen, held as text rather than a date type.
        ''' </summary>
        Public Const GeändertWannMaxLen As Integer = 10
        Private _GeändertWann As String = ""
        Public Property GeändertWann As String
            Get
                Return _GeändertWann
            End Get
            Set(value As String)
                ' Only truncation is applied; the value is not interpreted in any way.
                Dim strVal As String = Left((value), GeändertWannMaxLen)
                If String.Equals(strVal, _GeändertWann) Then Return
                _GeändertWann = strVal
                OnPropertyChanged(GeändertWannPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' First of the Boolean flags. Each one has a name constant and a backing field that
        ''' defaults to False, but no MaxLen, since there is nothing to truncate.
        ''' </summary>
        Public Const BenutzEinfPropertyName As String = "BenutzEinf"
        ''' <summary>
        ''' Defaults to False, so a plain New instance has this flag off until a caller or
        ''' CreateSupervisor turns it on.
        ''' </summary>
        Private _BenutzEinf As Boolean = False
        Public Property BenutzEinf As Boolean
            Get
                Return _BenutzEinf
            End Get
            Set(value As Boolean)
                ' Boolean setters skip the normalize step and go straight to the equality check:
                ' assigning False to a fresh instance raises nothing, while assigning True raises
                ' one notification.
                If value = _BenutzEinf Then Return
                _BenutzEinf = value
                OnPropertyChanged(BenutzEinfPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AndereBenutzÄndern; the non-ASCII characters in the constant must
        ''' match the property name exactly for name-based listeners.
        ''' </summary>
        Public Const AndereBenutzÄndernPropertyName As String = "AndereBenutzÄndern"
        Private _AndereBenutzÄndern As Boolean = False
        Public Property AndereBenutzÄndern As Boolean
            Get
                Return _AndereBenutzÄndern
            End Get
            Set(value As Boolean)
                ' Same early return as the other Boolean setters, so repeated True assignments
                ' notify only once.
                If value = _AndereBenutzÄndern Then Return
                _AndereBenutzÄndern = value
                OnPropertyChanged(AndereBenutzÄndernPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for FirmaEinf.
        ''' </summary>
        Public Const FirmaEinfPropertyName As String = "FirmaEinf"
        Private _FirmaEinf As Boolean = False
        Public Property FirmaEinf As Boolean
            Get
                Return _FirmaEinf
            End Get
            Set(value As Boolean)
                ' The comparison is on the stored Boolean only; there is no dependency between
                ' this flag and any other flag in the class.
                If value = _FirmaEinf Then Return
                _FirmaEinf = value
                OnPropertyChanged(FirmaEinfPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for FirmaLösch; it is independent of FirmaEinf, and setting one does not
        ''' change the other.
        ''' </summary>
        Public Const FirmaLöschPropertyName As String = "FirmaLösch"
        Private _FirmaLösch As Boolean = False
        Public Property FirmaLösch As Boolean
            Get
                Return _FirmaLösch
            End Get
            Set(value As Boolean)
                If value = _FirmaLösch Then Return
                _FirmaLösch = value
                OnPropertyChanged(FirmaLöschPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for KonfigÄndern.
        ''' </summary>
        Public Const KonfigÄndernPropertyName As String = "KonfigÄndern"
        Private _KonfigÄndern As Boolean = False
        Public Property KonfigÄndern As Boolean
            Get
                Return _KonfigÄndern
            End Get
            Set(value As Boolean)
                ' Early return keeps bound views from refreshing when the value is re-assigned
                ' unchanged.
                If value = _KonfigÄndern Then Return
                _KonfigÄndern = value
                OnPropertyChanged(KonfigÄndernPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Login.
        ''' </summary>
        Public Const LoginPropertyName As String = "Login"
        Private _Login As Boolean = False
        Public Property Login As Boolean
            Get
                Return _Login
            End Get
            Set(value As Boolean)
                ' A change from False to True, or back, raises exactly one notification carrying
                ' LoginPropertyName.
                If value = _Login Then Return
                _Login = value
                OnPropertyChanged(LoginPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Lohndaten.
        ''' </summary>
        Public Const LohndatenPropertyName As String = "Lohndaten"
        Private _Lohndaten As Boolean = False
        Public Property Lohndaten As Boolean
            Get
                Return _Lohndaten
            End Get
            Set(value As Boolean)
                If value = _Lohndaten Then Return
                _Lohndaten = value
                OnPropertyChanged(LohndatenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ArtLeistÄndern; ArtLeistAusFirmen further down is a separate flag with
        ''' its own field.
        ''' </summary>
        Public Const ArtLeistÄndernPropertyName As String = "ArtLeistÄndern"
        Private _ArtLeistÄndern As Boolean = False
        Public Property ArtLeistÄndern As Boolean
            Get
                Return _ArtLeistÄndern
            End Get
            Set(value As Boolean)
                If value = _ArtLeistÄndern Then Return
                _ArtLeistÄndern = value
                OnPropertyChanged(ArtLeistÄndernPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Start of the run of Aufruf flags. Each is a separate field with its own constant, so
        ''' adding one means adding all three members. If CreateSupervisor should turn it on, that
        ''' needs an explicit line there too.
        ''' </summary>
        Public Const AufrufFirmendatenPropertyName As String = "AufrufFirmendaten"
        Private _AufrufFirmendaten As Boolean = False
        Public Property AufrufFirmendaten As Boolean
            Get
                Return _AufrufFirmendaten
            End Get
            Set(value As Boolean)
                ' The same guard as the other Boolean setters.
                If value = _AufrufFirmendaten Then Return
                _AufrufFirmendaten = value
                OnPropertyChanged(AufrufFirmendatenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufKunden.
        ''' </summary>
        Public Const AufrufKundenPropertyName As String = "AufrufKunden"
        Private _AufrufKunden As Boolean = False
        Public Property AufrufKunden As Boolean
            Get
                Return _AufrufKunden
            End Get
            Set(value As Boolean)
                If value = _AufrufKunden Then Return
                _AufrufKunden = value
                OnPropertyChanged(AufrufKundenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufLieferanten.
        ''' </summary>
        Public Const AufrufLieferantenPropertyName As String = "AufrufLieferanten"
        Private _AufrufLieferanten As Boolean = False
        Public Property AufrufLieferanten As Boolean
            Get
                Return _AufrufLieferanten
            End Get
            Set(value As Boolean)
                If value = _AufrufLieferanten Then Return
                _AufrufLieferanten = value
                OnPropertyChanged(AufrufLieferantenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufArchitekten.
        ''' </summary>
        Public Const AufrufArchitektenPropertyName As String = "AufrufArchitekten"
        Private _AufrufArchitekten As Boolean = False
        Public Property AufrufArchitekten As Boolean
            Get
                Return _AufrufArchitekten
            End Get
            Set(value As Boolean)
                If value = _AufrufArchitekten Then Return
                _AufrufArchitekten = value
                OnPropertyChanged(AufrufArchitektenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufInteressenten.
        ''' </summary>
        Public Const AufrufInteressentenPropertyName As String = "AufrufInteressenten"
        Private _AufrufInteressenten As Boolean = False
        Public Property AufrufInteressenten As Boolean
            Get
                Return _AufrufInteressenten
            End Get
            Set(value As Boolean)
                If value = _AufrufInteressenten Then Return
                _AufrufInteressenten = value
                OnPropertyChanged(AufrufInteressentenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufAdressen.
        ''' </summary>
        Public Const AufrufAdressenPropertyName As String = "AufrufAdressen"
        Private _AufrufAdressen As Boolean = False
        Public Property AufrufAdressen As Boolean
            Get
                Return _AufrufAdressen
            End Get
            Set(value As Boolean)
                If value = _AufrufAdressen Then Return
                _AufrufAdressen = value
                OnPropertyChanged(AufrufAdressenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufArtikel.
        ''' </summary>
        Public Const AufrufArtikelPropertyName As String = "AufrufArtikel"
        Private _AufrufArtikel As Boolean = False
        Public Property AufrufArtikel As Boolean
            Get
                Return _AufrufArtikel
            End Get
            Set(value As Boolean)
                If value = _AufrufArtikel Then Return
                _AufrufArtikel = value
                OnPropertyChanged(AufrufArtikelPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufLeistungen.
        ''' </summary>
        Public Const AufrufLeistungenPropertyName As String = "AufrufLeistungen"
        Private _AufrufLeistungen As Boolean = False
        Public Property AufrufLeistungen As Boolean
            Get
                Return _AufrufLeistungen
            End Get
            Set(value As Boolean)
                If value = _AufrufLeistungen Then Return
                _AufrufLeistungen = value
                OnPropertyChanged(AufrufLeistungenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufLV.
        ''' </summary>
        Public Const AufrufLVPropertyName As String = "AufrufLV"
        Private _AufrufLV As Boolean = False
        Public Property AufrufLV As Boolean
            Get
                Return _AufrufLV
            End Get
            Set(value As Boolean)
                If value = _AufrufLV Then Return
                _AufrufLV = value
                OnPropertyChanged(AufrufLVPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufSVSatz.
        ''' </summary>
        Public Const AufrufSVSatzPropertyName As String = "AufrufSVSatz"
        Private _AufrufSVSatz As Boolean = False
        Public Property AufrufSVSatz As Boolean
            Get
                Return _AufrufSVSatz
            End Get
            Set(value As Boolean)
                If value = _AufrufSVSatz Then Return
                _AufrufSVSatz = value
                OnPropertyChanged(AufrufSVSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufStammdaten.
        ''' </summary>
        Public Const AufrufStammdatenPropertyName As String = "AufrufStammdaten"
        Private _AufrufStammdaten As Boolean = False
        Public Property AufrufStammdaten As Boolean
            Get
                Return _AufrufStammdaten
            End Get
            Set(value As Boolean)
                If value = _AufrufStammdaten Then Return
                _AufrufStammdaten = value
                OnPropertyChanged(AufrufStammdatenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufProjekt.
        ''' </summary>
        Public Const AufrufProjektPropertyName As String = "AufrufProjekt"
        Private _AufrufProjekt As Boolean = False
        Public Property AufrufProjekt As Boolean
            Get
                Return _AufrufProjekt
            End Get
            Set(value As Boolean)
                If value = _AufrufProjekt Then Return
                _AufrufProjekt = value
                OnPropertyChanged(AufrufProjektPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufReparatur.
        ''' </summary>
        Public Const AufrufReparaturPropertyName As String = "AufrufReparatur"
        Private _AufrufReparatur As Boolean = False
        Public Property AufrufReparatur As Boolean
            Get
                Return _AufrufReparatur
            End Get
            Set(value As Boolean)
                If value = _AufrufReparatur Then Return
                _AufrufReparatur = value
                OnPropertyChanged(AufrufReparaturPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufNachkalk.
        ''' </summary>
        Public Const AufrufNachkalkPropertyName As String = "AufrufNachkalk"
        Private _AufrufNachkalk As Boolean = False
        Public Property AufrufNachkalk As Boolean
            Get
                Return _AufrufNachkalk
            End Get
            Set(value As Boolean)
                If value = _AufrufNachkalk Then Return
                _AufrufNachkalk = value
                OnPropertyChanged(AufrufNachkalkPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufStatistik.
        ''' </summary>
        Public Const AufrufStatistikPropertyName As String = "AufrufStatistik"
        Private _AufrufStatistik As Boolean = False
        Public Property AufrufStatistik As Boolean
            Get
                Return _AufrufStatistik
            End Get
            Set(value As Boolean)
                If value = _AufrufStatistik Then Return
                _AufrufStatistik = value
                OnPropertyChanged(AufrufStatistikPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufLager.
        ''' </summary>
        Public Const AufrufLagerPropertyName As String = "AufrufLager"
        Private _AufrufLager As Boolean = False
        Public Property AufrufLager As Boolean
            Get
                Return _AufrufLager
            End Get
            Set(value As Boolean)
                If value = _AufrufLager Then Return
                _AufrufLager = value
                OnPropertyChanged(AufrufLagerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufInventur.
        ''' </summary>
        Public Const AufrufInventurPropertyName As String = "AufrufInventur"
        Private _AufrufInventur As Boolean = False
        Public Property AufrufInventur As Boolean
            Get
                Return _AufrufInventur
            End Get
            Set(value As Boolean)
                If value = _AufrufInventur Then Return
                _AufrufInventur = value
                OnPropertyChanged(AufrufInventurPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufBestellung.
        ''' </summary>
        Public Const AufrufBestellungPropertyName As String = "AufrufBestellung"
        Private _AufrufBestellung As Boolean = False
        Public Property AufrufBestellung As Boolean
            Get
                Return _AufrufBestellung
            End Get
            Set(value As Boolean)
                If value = _AufrufBestellung Then Return
                _AufrufBestellung = value
                OnPropertyChanged(AufrufBestellungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufText.
        ''' </summary>
        Public Const AufrufTextPropertyName As String = "AufrufText"
        Private _AufrufText As Boolean = False
        Public Property AufrufText As Boolean
            Get
                Return _AufrufText
            End Get
            Set(value As Boolean)
                If value = _AufrufText Then Return
                _AufrufText = value
                OnPropertyChanged(AufrufTextPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufPlaner.
        ''' </summary>
        Public Const AufrufPlanerPropertyName As String = "AufrufPlaner"
        Private _AufrufPlaner As Boolean = False
        Public Property AufrufPlaner As Boolean
            Get
                Return _AufrufPlaner
            End Get
            Set(value As Boolean)
                If value = _AufrufPlaner Then Return
                _AufrufPlaner = value
                OnPropertyChanged(AufrufPlanerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufABI.
        ''' </summary>
        Public Const AufrufABIPropertyName As String = "AufrufABI"
        Private _AufrufABI As Boolean = False
        Public Property AufrufABI As Boolean
            Get
                Return _AufrufABI
            End Get
            Set(value As Boolean)
                If value = _AufrufABI Then Return
                _AufrufABI = value
                OnPropertyChanged(AufrufABIPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufOP.
        ''' </summary>
        Public Const AufrufOPPropertyName As String = "AufrufOP"
        Private _AufrufOP As Boolean = False
        Public Property AufrufOP As Boolean
            Get
                Return _AufrufOP
            End Get
            Set(value As Boolean)
                If value = _AufrufOP Then Return
                _AufrufOP = value
                OnPropertyChanged(AufrufOPPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufCAD.
        ''' </summary>
        Public Const AufrufCADPropertyName As String = "AufrufCAD"
        Private _AufrufCAD As Boolean = False
        Public Property AufrufCAD As Boolean
            Get
                Return _AufrufCAD
            End Get
            Set(value As Boolean)
                If value = _AufrufCAD Then Return
                _AufrufCAD = value
                OnPropertyChanged(AufrufCADPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufTätigkeiten; the umlaut is part of both the constant's value and
        ''' the property name.
        ''' </summary>
        Public Const AufrufTätigkeitenPropertyName As String = "AufrufTätigkeiten"
        Private _AufrufTätigkeiten As Boolean = False
        Public Property AufrufTätigkeiten As Boolean
            Get
                Return _AufrufTätigkeiten
            End Get
            Set(value As Boolean)
                If value = _AufrufTätigkeiten Then Return
                _AufrufTätigkeiten = value
                OnPropertyChanged(AufrufTätigkeitenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufKonfiguration; it is a separate field from KonfigÄndern, and the
        ''' two are never linked in this class.
        ''' </summary>
        Public Const AufrufKonfigurationPropertyName As String = "AufrufKonfiguration"
        Private _AufrufKonfiguration As Boolean = False
        Public Property AufrufKonfiguration As Boolean
            Get
                Return _AufrufKonfiguration
            End Get
            Set(value As Boolean)
                If value = _AufrufKonfiguration Then Return
                _AufrufKonfiguration = value
                OnPropertyChanged(AufrufKonfigurationPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufMitarbeiter.
        ''' </summary>
        Public Const AufrufMitarbeiterPropertyName As String = "AufrufMitarbeiter"
        Private _AufrufMitarbeiter As Boolean = False
        Public Property AufrufMitarbeiter As Boolean
            Get
                Return _AufrufMitarbeiter
            End Get
            Set(value As Boolean)
                If value = _AufrufMitarbeiter Then Return
                _AufrufMitarbeiter = value
                OnPropertyChanged(AufrufMitarbeiterPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufMitarbeiterEinsehen; it is stored independently of
        ''' AufrufMitarbeiter, so one can be True while the other is False.
        ''' </summary>
        Public Const AufrufMitarbeiterEinsehenPropertyName As String = "AufrufMitarbeiterEinsehen"
        Private _AufrufMitarbeiterEinsehen As Boolean = False
        Public Property AufrufMitarbeiterEinsehen As Boolean
            Get
                Return _AufrufMitarbeiterEinsehen
            End Get
            Set(value As Boolean)
                If value = _AufrufMitarbeiterEinsehen Then Return
                _AufrufMitarbeiterEinsehen = value
                OnPropertyChanged(AufrufMitarbeiterEinsehenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufFormulardesigner.
        ''' </summary>
        Public Const AufrufFormulardesignerPropertyName As String = "AufrufFormulardesigner"
        Private _AufrufFormulardesigner As Boolean = False
        Public Property AufrufFormulardesigner As Boolean
            Get
                Return _AufrufFormulardesigner
            End Get
            Set(value As Boolean)
                If value = _AufrufFormulardesigner Then Return
                _AufrufFormulardesigner = value
                OnPropertyChanged(AufrufFormulardesignerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for AufrufChefInfoSystem.
        ''' </summary>
        Public Const AufrufChefInfoSystemPropertyName As String = "AufrufChefInfoSystem"
        Private _AufrufChefInfoSystem As Boolean = False
        Public Property AufrufChefInfoSystem As Boolean
            Get
                Return _AufrufChefInfoSystem
            End Get
            Set(value As Boolean)
                ' The same early-return guard as every other Boolean setter in the class.
                If value = _AufrufChefInfoSystem Then Return
                _AufrufChefInfoSystem = value
                OnPropertyChanged(AufrufChefInfoSystemPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' First of ten numbered flags, ZusatzRecht1 to ZusatzRecht10. They are separate fields
        ''' rather than an array, so code that needs to loop over them has to list each property by
        ''' name.
        ''' </summary>
        Public Const ZusatzRecht1PropertyName As String = "ZusatzRecht1"
        Private _ZusatzRecht1 As Boolean = False
        Public Property ZusatzRecht1 As Boolean
            Get
                Return _ZusatzRecht1
            End Get
            Set(value As Boolean)
                ' Identical guard-store-notify sequence to the other flags; only the constant
                ' passed to OnPropertyChanged differs.
                If value = _ZusatzRecht1 Then Return
                _ZusatzRecht1 = value
                OnPropertyChanged(ZusatzRecht1PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht2.
        ''' </summary>
        Public Const ZusatzRecht2PropertyName As String = "ZusatzRecht2"
        Private _ZusatzRecht2 As Boolean = False
        Public Property ZusatzRecht2 As Boolean
            Get
                Return _ZusatzRecht2
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht2 Then Return
                _ZusatzRecht2 = value
                OnPropertyChanged(ZusatzRecht2PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht3.
        ''' </summary>
        Public Const ZusatzRecht3PropertyName As String = "ZusatzRecht3"
        Private _ZusatzRecht3 As Boolean = False
        Public Property ZusatzRecht3 As Boolean
            Get
                Return _ZusatzRecht3
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht3 Then Return
                _ZusatzRecht3 = value
                OnPropertyChanged(ZusatzRecht3PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht4.
        ''' </summary>
        Public Const ZusatzRecht4PropertyName As String = "ZusatzRecht4"
        Private _ZusatzRecht4 As Boolean = False
        Public Property ZusatzRecht4 As Boolean
            Get
                Return _ZusatzRecht4
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht4 Then Return
                _ZusatzRecht4 = value
                OnPropertyChanged(ZusatzRecht4PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht5.
        ''' </summary>
        Public Const ZusatzRecht5PropertyName As String = "ZusatzRecht5"
        Private _ZusatzRecht5 As Boolean = False
        Public Property ZusatzRecht5 As Boolean
            Get
                Return _ZusatzRecht5
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht5 Then Return
                _ZusatzRecht5 = value
                OnPropertyChanged(ZusatzRecht5PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht6.
        ''' </summary>
        Public Const ZusatzRecht6PropertyName As String = "ZusatzRecht6"
        Private _ZusatzRecht6 As Boolean = False
        Public Property ZusatzRecht6 As Boolean
            Get
                Return _ZusatzRecht6
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht6 Then Return
                _ZusatzRecht6 = value
                OnPropertyChanged(ZusatzRecht6PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht7.
        ''' </summary>
        Public Const ZusatzRecht7PropertyName As String = "ZusatzRecht7"
        Private _ZusatzRecht7 As Boolean = False
        Public Property ZusatzRecht7 As Boolean
            Get
                Return _ZusatzRecht7
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht7 Then Return
                _ZusatzRecht7 = value
                OnPropertyChanged(ZusatzRecht7PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht8.
        ''' </summary>
        Public Const ZusatzRecht8PropertyName As String = "ZusatzRecht8"
        Private _ZusatzRecht8 As Boolean = False
        Public Property ZusatzRecht8 As Boolean
            Get
                Return _ZusatzRecht8
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht8 Then Return
                _ZusatzRecht8 = value
                OnPropertyChanged(ZusatzRecht8PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ZusatzRecht9.
        ''' </summary>
        Public Const ZusatzRecht9PropertyName As String = "ZusatzRecht9"
        Private _ZusatzRecht9 As Boolean = False
        Public Property ZusatzRecht9 As Boolean
            Get
                Return _ZusatzRecht9
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht9 Then Return
                _ZusatzRecht9 = value
                OnPropertyChanged(ZusatzRecht9PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Last of the numbered flags. A ZusatzRecht11 would need its own constant, field and
        ''' property following this block.
        ''' </summary>
        Public Const ZusatzRecht10PropertyName As String = "ZusatzRecht10"
        Private _ZusatzRecht10 As Boolean = False
        Public Property ZusatzRecht10 As Boolean
            Get
                Return _ZusatzRecht10
            End Get
            Set(value As Boolean)
                If value = _ZusatzRecht10 Then Return
                _ZusatzRecht10 = value
                OnPropertyChanged(ZusatzRecht10PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for SQLUser.
        ''' </summary>
        Public Const SQLUserPropertyName As String = "SQLUser"
        ''' <summary>
        ''' 50-character cap; longer input keeps its first 50 characters.
        ''' </summary>
        Public Const SQLUserMaxLen As Integer = 50
        Private _SQLUser As String = ""
        Public Property SQLUser As String
            Get
                Return _SQLUser
            End Get
            Set(value As String)
                ' Cut to SQLUserMaxLen before the comparison, as in every text setter here.
                Dim strVal As String = Left((value), SQLUserMaxLen)
                If String.Equals(strVal, _SQLUser) Then Return
                _SQLUser = strVal
                OnPropertyChanged(SQLUserPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for SQLPasswd.
        ''' </summary>
        Public Const SQLPasswdPropertyName As String = "SQLPasswd"
        ''' <summary>
        ''' 50 characters here, compared with 10 for Passwd, so the two password-named fields accept
        ''' different lengths.
        ''' </summary>
        Public Const SQLPasswdMaxLen As Integer = 50
        Private _SQLPasswd As String = ""
        Public Property SQLPasswd As String
            Get
                Return _SQLPasswd
            End Get
            Set(value As String)
                ' Truncated to SQLPasswdMaxLen before comparison and storage.
                Dim strVal As String = Left((value), SQLPasswdMaxLen)
                If String.Equals(strVal, _SQLPasswd) Then Return
                _SQLPasswd = strVal
                OnPropertyChanged(SQLPasswdPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' First of three numbered text fields, Abteilung1 to Abteilung3, each with its own
        ''' 50-character cap and constant.
        ''' </summary>
        Public Const Abteilung1PropertyName As String = "Abteilung1"
        Public Const Abteilung1MaxLen As Integer = 50
        Private _Abteilung1 As String = ""
        Public Property Abteilung1 As String
            Get
                Return _Abteilung1
            End Get
            Set(value As String)
                ' Truncation to 50 characters, then the ordinal equality check.
                Dim strVal As String = Left((value), Abteilung1MaxLen)
                If String.Equals(strVal, _Abteilung1) Then Return
                _Abteilung1 = strVal
                OnPropertyChanged(Abteilung1PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Abteilung2.
        ''' </summary>
        Public Const Abteilung2PropertyName As String = "Abteilung2"
        Public Const Abteilung2MaxLen As Integer = 50
        Private _Abteilung2 As String = ""
        Public Property Abteilung2 As String
            Get
                Return _Abteilung2
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), Abteilung2MaxLen)
                If String.Equals(strVal, _Abteilung2) Then Return
                _Abteilung2 = strVal
                OnPropertyChanged(Abteilung2PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Abteilung3.
        ''' </summary>
        Public Const Abteilung3PropertyName As String = "Abteilung3"
        Public Const Abteilung3MaxLen As Integer = 50
        Private _Abteilung3 As String = ""
        Public Property Abteilung3 As String
            Get
                Return _Abteilung3
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), Abteilung3MaxLen)
                If String.Equals(strVal, _Abteilung3) Then Return
                _Abteilung3 = strVal
                OnPropertyChanged(Abteilung3PropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Tel.
        ''' </summary>
        Public Const TelPropertyName As String = "Tel"
        ''' <summary>
        ''' The cap is the only constraint: the setter does not check that the text contains digits
        ''' or follows any number format.
        ''' </summary>
        Public Const TelMaxLen As Integer = 50
        Private _Tel As String = ""
        Public Property Tel As String
            Get
                Return _Tel
            End Get
            Set(value As String)
                ' Input longer than 50 characters is shortened; shorter input passes as is.
                Dim strVal As String = Left((value), TelMaxLen)
                If String.Equals(strVal, _Tel) Then Return
                _Tel = strVal
                OnPropertyChanged(TelPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Fax; same cap and handling as Tel.
        ''' </summary>
        Public Const FaxPropertyName As String = "Fax"
        Public Const FaxMaxLen As Integer = 50
        Private _Fax As String = ""
        Public Property Fax As String
            Get
                Return _Fax
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), FaxMaxLen)
                If String.Equals(strVal, _Fax) Then Return
                _Fax = strVal
                OnPropertyChanged(FaxPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Handy; same cap and handling as Tel.
        ''' </summary>
        Public Const HandyPropertyName As String = "Handy"
        Public Const HandyMaxLen As Integer = 50
        Private _Handy As String = ""
        Public Property Handy As String
            Get
                Return _Handy
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), HandyMaxLen)
                If String.Equals(strVal, _Handy) Then Return
                _Handy = strVal
                OnPropertyChanged(HandyPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for eMail; the lower-case first letter is part of both the constant and
        ''' the property name.
        ''' </summary>
        Public Const eMailPropertyName As String = "eMail"
        Public Const eMailMaxLen As Integer = 50
        Private _eMail As String = ""
        Public Property eMail As String
            Get
                Return _eMail
            End Get
            Set(value As String)
                ' Only length is enforced; the text is not checked for any address syntax.
                Dim strVal As String = Left((value), eMailMaxLen)
                If String.Equals(strVal, _eMail) Then Return
                _eMail = strVal
                OnPropertyChanged(eMailPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Homepage.
        ''' </summary>
        Public Const HomepagePropertyName As String = "Homepage"
        Public Const HomepageMaxLen As Integer = 50
        Private _Homepage As String = ""
        Public Property Homepage As String
            Get
                Return _Homepage
            End Get
            Set(value As String)
                ' Truncated to 50 characters and otherwise stored as given.
                Dim strVal As String = Left((value), HomepageMaxLen)
                If String.Equals(strVal, _Homepage) Then Return
                _Homepage = strVal
                OnPropertyChanged(HomepagePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Kurzzeichen.
        ''' </summary>
        Public Const KurzzeichenPropertyName As String = "Kurzzeichen"
        ''' <summary>
        ''' 10-character cap: an 11-character input drops its last character.
        ''' </summary>
        Public Const KurzzeichenMaxLen As Integer = 10
        Private _Kurzzeichen As String = ""
        Public Property Kurzzeichen As String
            Get
                Return _Kurzzeichen
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), KurzzeichenMaxLen)
                If String.Equals(strVal, _Kurzzeichen) Then Return
                _Kurzzeichen = strVal
                OnPropertyChanged(KurzzeichenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for FIBUKonto.
        ''' </summary>
        Public Const FIBUKontoPropertyName As String = "FIBUKonto"
        ''' <summary>
        ''' Held as a 10-character String, so a value such as "0012345" keeps its leading zeros
        ''' exactly as entered.
        ''' </summary>
        Public Const FIBUKontoMaxLen As Integer = 10
        Private _FIBUKonto As String = ""
        Public Property FIBUKonto As String
            Get
                Return _FIBUKonto
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), FIBUKontoMaxLen)
                If String.Equals(strVal, _FIBUKonto) Then Return
                _FIBUKonto = strVal
                OnPropertyChanged(FIBUKontoPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for TechnischerPlatz.
        ''' </summary>
        Public Const TechnischerPlatzPropertyName As String = "TechnischerPlatz"
        Private _TechnischerPlatz As Boolean = False
        Public Property TechnischerPlatz As Boolean
            Get
                Return _TechnischerPlatz
            End Get
            Set(value As Boolean)
                ' Same Boolean guard; the default False holds until a caller or CreateSupervisor
                ' changes it.
                If value = _TechnischerPlatz Then Return
                _TechnischerPlatz = value
                OnPropertyChanged(TechnischerPlatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for ArtLeistAusFirmen.
        ''' </summary>
        Public Const ArtLeistAusFirmenPropertyName As String = "ArtLeistAusFirmen"
        Private _ArtLeistAusFirmen As Boolean = False
        Public Property ArtLeistAusFirmen As Boolean
            Get
                Return _ArtLeistAusFirmen
            End Get
            Set(value As Boolean)
                If value = _ArtLeistAusFirmen Then Return
                _ArtLeistAusFirmen = value
                OnPropertyChanged(ArtLeistAusFirmenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for MareonPN.
        ''' </summary>
        Public Const MareonPNPropertyName As String = "MareonPN"
        ''' <summary>
        ''' 20-character cap: a 25-character value keeps its first 20 characters.
        ''' </summary>
        Public Const MareonPNMaxLen As Integer = 20
        Private _MareonPN As String = ""
        Public Property MareonPN As String
            Get
                Return _MareonPN
            End Get
            Set(value As String)
                Dim strVal As String = Left((value), MareonPNMaxLen)
                If String.Equals(strVal, _MareonPN) Then Return
                _MareonPN = strVal
                OnPropertyChanged(MareonPNPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Projektgruppe.
        ''' </summary>
        Public Const ProjektgruppePropertyName As String = "Projektgruppe"
        ''' <summary>
        ''' The largest cap in the class; input up to 100 characters is stored whole.
        ''' </summary>
        Public Const ProjektgruppeMaxLen As Integer = 100
        Private _Projektgruppe As String = ""
        Public Property Projektgruppe As String
            Get
                Return _Projektgruppe
            End Get
            Set(value As String)
                ' Cut to ProjektgruppeMaxLen before the equality check.
                Dim strVal As String = Left((value), ProjektgruppeMaxLen)
                If String.Equals(strVal, _Projektgruppe) Then Return
                _Projektgruppe = strVal
                OnPropertyChanged(ProjektgruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for RecordNr.
        ''' </summary>
        Public Const RecordNrPropertyName As String = "RecordNr"
        ''' <summary>
        ''' Defaults to 0. CreateSupervisor does not assign it, so an instance from that factory
        ''' keeps 0 here.
        ''' </summary>
        Private _RecordNr As Integer = 0
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' Integer setters have no range check or normalization; any value, including
                ' negatives, is stored and notified if it differs.
                If value = _RecordNr Then Return
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Name constant for Nummer.
        ''' </summary>
        Public Const NummerPropertyName As String = "Nummer"
        ''' <summary>
        ''' Defaults to 0, which differs from SUPERVISOR_PID, so CreateSupervisor's assignment at
        ''' construction is a real change.
        ''' </summary>
        Private _Nummer As Integer = 0
        Public Property Nummer As Integer
            Get
                Return _Nummer
            End Get
            Set(value As Integer)
                ' Only an actual change of number raises a notification; assigning 999 twice
                ' notifies once.
                If value = _Nummer Then Return
                _Nummer = value
                OnPropertyChanged(NummerPropertyName)
            End Set
        End Property


        ''' <summary>
        ''' Returns a new instance on each call, with no caching: two calls give two separate
        ''' objects, and changing one does not affect the other. Values are set through the public
        ''' setters, so truncation caps and equality checks apply here exactly as for external
        ''' callers.
        ''' </summary>
        Public Shared Function CreateSupervisor() As VelvelorPasswd
            Dim wp As New VelvelorPasswd
            ' The With block runs every assignment on the same new object, in the order listed.
            ' Since the Boolean fields start False, each True assignment counts as a change and
            ' calls OnPropertyChanged once.
            With wp
                ' "Supervisor" is 10 characters, well under NameMaxLen, so it is stored unchanged.
                .Name = "Supervisor"
                ' Setting Nummer to the public constant gives code outside the class a number to
                ' look for.
                .Nummer = SUPERVISOR_PID
                ' The constant passes through the Passwd setter, so anything beyond PasswdMaxLen
                ' would be cut before storage.
                .Passwd = SUPERVISOR_PASSWD
                ' From here on, the listed flags are switched from their False default to True.
                .BenutzEinf = True
                .AndereBenutzÄndern = True
                .FirmaEinf = True
                .FirmaLösch = True
                .KonfigÄndern = True
                .Login = True
                .Lohndaten = True
                .ArtLeistÄndern = True
                ' The Aufruf group is enabled property by property; a flag missing from this list
                ' keeps its default.
                .AufrufFirmendaten = True
                .AufrufKunden = True
                .AufrufLieferanten = True
                .AufrufArchitekten = True
                .AufrufInteressenten = True
                .AufrufAdressen = True
                .AufrufArtikel = True
                .AufrufLeistungen = True
                .AufrufLV = True
                .AufrufSVSatz = True
                .AufrufStammdaten = True
                .AufrufProjekt = True
                .AufrufReparatur = True
                .AufrufNachkalk = True
                .AufrufStatistik = True
                .AufrufLager = True
                .AufrufInventur = True
                .AufrufBestellung = True
                .AufrufText = True
                .AufrufPlaner = True
                .AufrufABI = True
                .AufrufOP = True
                .AufrufCAD = True
                .AufrufTätigkeiten = True
                .AufrufKonfiguration = True
                .AufrufMitarbeiter = True
                .AufrufMitarbeiterEinsehen = True
                .AufrufFormulardesigner = True
                ' The ten numbered flags are set one by one, since there is no collection to loop
                ' over.
                .ZusatzRecht1 = True
                .ZusatzRecht2 = True
                .ZusatzRecht3 = True
                .ZusatzRecht4 = True
                .ZusatzRecht5 = True
                .ZusatzRecht6 = True
                .ZusatzRecht7 = True
                .ZusatzRecht8 = True
                .ZusatzRecht9 = True
                .ZusatzRecht10 = True
                ' TechnischerPlatz and ArtLeistAusFirmen sit outside the Aufruf and ZusatzRecht
                ' groups and are enabled separately here.
                .TechnischerPlatz = True
                .ArtLeistAusFirmen = True
            End With
            ' The text fields other than Name and Passwd, and RecordNr, are left at their defaults
            ' in the returned object.
            Return wp
        End Function

    End Class

End Namespace
