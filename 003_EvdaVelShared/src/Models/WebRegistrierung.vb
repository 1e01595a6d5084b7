' Stores one registration record for a connected device with its identifiers, company and address
' data, license and demo settings, registration key values and audit fields. Each text property
' uses a private backing field whose setter replaces Nothing with an empty string and truncates
' with Left to the MaxLen constant declared next to it. Reads never yield Nothing, and lengths
' stay within those limits. Several limits differ from the same-named ones in WebProjekt: Strasse
' is 50 here against 30 there, and PLZ is 5 against 6. Copying values between the two models can
' therefore shorten them.
Namespace Models
'Auflistung der angebundenen Handy's - Appanmeldung
Public Class WebRegistrierung
    Private _GeräteID As String = ""
    Public Property GeräteID As String
        Get
            Return _GeräteID
        End Get
        Set(value As String)
            ' Truncation is silent: a 60-character identifier keeps only its first 50 characters
            ' and no error is raised, so two IDs that differ only after character 50 end up equal.
            _GeräteID = Left(If(value, ""), GeräteIDMaxLen)
        End Set
    End Property
    Public Const GeräteIDMaxLen As Integer = 50
    Public Property Aktiv As Boolean = False

    Private _DeviceID As String = ""
    Public Property DeviceID As String
        Get
            Return _DeviceID
        End Get
        Set(value As String)
            _DeviceID = Left(If(value, ""), DeviceIDMaxLen)
        End Set
    End Property
    Public Const DeviceIDMaxLen As Integer = 50
    Private _DeviceName As String = ""
    Public Property DeviceName As String
        Get
            Return _DeviceName
        End Get
        Set(value As String)
            _DeviceName = Left(If(value, ""), DeviceNameMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' The device name allows 255 characters, the widest limit in this class.
    ''' </summary>
    Public Const DeviceNameMaxLen As Integer = 255
    Private _Firma As String = ""
    Public Property Firma As String
        Get
            Return _Firma
        End Get
        Set(value As String)
            _Firma = Left(If(value, ""), FirmaMaxLen)
        End Set
    End Property
    Public Const FirmaMaxLen As Integer = 50
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Public Const KundeNrMaxLen As Integer = 10


    Private _Nr As String = ""
    Public Property Nr As String
        Get
            Return _Nr
        End Get
        Set(value As String)
            ' Nr holds at most 5 characters, so 123456 is stored as 12345.
            _Nr = Left(If(value, ""), NrMaxLen)
        End Set
    End Property
    Public Const NrMaxLen As Integer = 5
    Private _Mail As String = ""
    Public Property Mail As String
        Get
            Return _Mail
        End Get
        Set(value As String)
            _Mail = Left(If(value, ""), MailMaxLen)
        End Set
    End Property
    Public Const MailMaxLen As Integer = 50
    Private _Strasse As String = ""
    Public Property Strasse As String
        Get
            Return _Strasse
        End Get
        Set(value As String)
            _Strasse = Left(If(value, ""), StrasseMaxLen)
        End Set
    End Property
    Public Const StrasseMaxLen As Integer = 50
    Private _Ort As String = ""
    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            _Ort = Left(If(value, ""), OrtMaxLen)
        End Set
    End Property
    Public Const OrtMaxLen As Integer = 50
    Private _PLZ As String = ""
    Public Property PLZ As String
        Get
            Return _PLZ
        End Get
        Set(value As String)
            _PLZ = Left(If(value, ""), PLZMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' PLZ is limited to 5 characters here, so a 6-character value taken from WebProjekt.PLZ loses
    ''' its last character.
    ''' </summary>
    Public Const PLZMaxLen As Integer = 5
    Private _Telefon As String = ""
    Public Property Telefon As String
        Get
            Return _Telefon
        End Get
        Set(value As String)
            _Telefon = Left(If(value, ""), TelefonMaxLen)
        End Set
    End Property
    Public Const TelefonMaxLen As Integer = 20

    Public Property DemoModus As Boolean = False
    ''' <summary>
    ''' Nullable date that stays Nothing unless assigned; this class does not relate it to
    ''' DemoModus, so any check combining the two is up to the caller.
    ''' </summary>
    Public Property DemoStichtag As DateTime? = Nothing

    Public Property LizenzAnzahl As Integer = 0
    Private _RegKeyCode As String = ""
    Public Property RegKeyCode As String
        Get
            Return _RegKeyCode
        End Get
        Set(value As String)
            _RegKeyCode = Left(If(value, ""), RegKeyCodeMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' RegKeyCode keeps 6 characters while RegKeyCodeRegister keeps 8; assigning the same
    ''' 8-character string to both stores it whole in RegKeyCodeRegister but only its first 6
    ''' characters in RegKeyCode.
    ''' </summary>
    Public Const RegKeyCodeMaxLen As Integer = 6
    Private _RegKeyCodeRegister As String = ""
    Public Property RegKeyCodeRegister As String
        Get
            Return _RegKeyCodeRegister
        End Get
        Set(value As String)
            _RegKeyCodeRegister = Left(If(value, ""), RegKeyCodeRegisterMaxLen)
        End Set
    End Property
    Public Const RegKeyCodeRegisterMaxLen As Integer = 8
    Public Property RegKeyTransmitted As Boolean = False
    Private _LizenzInit As String = ""
    Public Property LizenzInit As String
        Get
            Return _LizenzInit
        End Get
        Set(value As String)
            _LizenzInit = Left(If(value, ""), LizenzInitMaxLen)
        End Set
    End Property
    Public Const LizenzInitMaxLen As Integer = 8

    Public Property RegistriertAm As System.DateTime? = Nothing
    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            _BearbeitetVon = Left(If(value, ""), BearbeitetVonMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' BearbeitetVon is capped at 20 characters here, well below the 100 allowed by
    ''' WebProjekt.BearbeitetVon.
    ''' </summary>
    Public Const BearbeitetVonMaxLen As Integer = 20
    Public Property BearbeitetAm As System.DateTime? = Nothing
    Private _Bemerkung As String = ""
    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set(value As String)
            _Bemerkung = Left(If(value, ""), BemerkungMaxLen)
        End Set
    End Property
    Public Const BemerkungMaxLen As Integer = 100
    Public Property LizenzÄnderung As System.DateTime? = Nothing

    Public Property ID_MitarbeiterFilter As Integer = 0
    Private _AppCode As String = ""
    Public Property AppCode As String
        Get
            Return _AppCode
        End Get
        Set(value As String)
            _AppCode = Left(If(value, ""), AppCodeMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' With a limit of 1, AppCode keeps only the first character: XYZ is stored as X.
    ''' </summary>
    Public Const AppCodeMaxLen As Integer = 1
    Public Property FirmenNr As Integer = 0
    ''' <summary>
    ''' PhotoExport is an Integer rather than a Boolean and starts at 0; this class enforces no
    ''' range of allowed values.
    ''' </summary>
    Public Property PhotoExport As Integer = 0
    Public Property DisplayGPSMap As Boolean = False
    Public Property LizenzAlarm As Boolean = False

End Class
End Namespace
