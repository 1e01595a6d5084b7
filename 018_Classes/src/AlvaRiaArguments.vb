' Carries the settings of one export or import run and reports the outcome of an operation as an
' exception with a severity, optionally with a data payload. Every AlvaRiaArguments property reads
' and writes a Shared field, so all instances share one set of values, and the last constructor
' call or setter wins for the whole process. Most setters raise PropertyChanged through the
' inherited OnPropertyChanged so bound views refresh. AlvaRiaResult pairs an Exception with an
' enumTypeOfError, and AlvaRiaResult(Of T) adds a typed Data value on top of it.
Imports Common.VB.Classes

Public Class AlvaRiaArguments
    Inherits PropertyChangedBase


    ''' <summary>
    ''' Each backing field holds one value for the whole process, not one per instance, yet
    ''' PropertyChanged is raised only on the instance whose setter ran, so a view bound to a
    ''' different instance is not told of the change.
    ''' </summary>
    Private Shared _DateiPfad As String
    Private Shared _OrdnerPfad As String
    Private Shared _Modus As String
    Private Shared _Tabelle As String
    Private Shared _FirmenNr As Integer
    Private Shared _VelvelorDataDir As String
    Private Shared _DBType As String
    Private Shared _SQLServer As String
    Private Shared _SQLUser As String
    Private Shared _SQLPassword As String
    Private Shared _AdressArt As String
    Private Shared _AdressenNurGeänderte As Boolean
    Private Shared _DatumVon As Date
    Private Shared _DatumBis As Date
    Private Shared _StandardBankKonto As String
    Private Shared _ZahlungExportieren As Boolean
    Private Shared _GutschriftExportieren As Boolean
    Private Shared _MitBelegen As Boolean
    Private Shared _Festschreibung As Boolean
    Private Shared _GegenkontoStattLieferantenNr As Boolean
    Private Shared _LetztesExportDatum As Date
    Private Shared _KundenNrNachSachkonto As Boolean
    Private Shared _KundenNrSachkontoAuffuellen As Boolean
    Private Shared _BeiSchlussRechnungNurRestbetrag As Boolean
    Private Shared _BuchungstypUebergabe As Boolean

    Private Shared _UserNr As Integer
    Private Shared _WDUserDisplayName As String
    ''' <summary>
    ''' Kostenstelle1 and Kostenstelle2 have no constructor parameter, so after construction they
    ''' still hold whatever any earlier instance assigned, or Nothing if none did.
    ''' </summary>
    Private Shared _Kostenstelle1 As String
    Private Shared _Kostenstelle2 As String

    Private Shared DefaultDateFormat As String = "yyyyMMdd"

    ''' <summary>
    ''' Changing DateiPfad later does not recompute OrdnerPfad; that folder is derived from the path
    ''' only in the constructor.
    ''' </summary>
    Public Property DateiPfad As String
        Get
            Return _DateiPfad
        End Get
        Set(value As String)
            _DateiPfad = value
            ' The property name is passed as a string literal, so renaming a property means
            ' updating this literal too, or bound views stop refreshing for it.
            OnPropertyChanged("DateiPfad")
        End Set
    End Property
    ''' <summary>
    ''' The setters of Modus, Tabelle, FirmenNr, VelvelorDataDir, DBType, the SQL settings, UserNr and
    ''' WDUserDisplayName raise no PropertyChanged, so bound views do not see changes made through
    ''' them.
    ''' </summary>
    Public Property Modus As String
        Get
            Return _Modus
        End Get
        Set(ByVal Value As String)
            _Modus = Value
        End Set
    End Property
    Public Property Tabelle As String
        Get
            Return _Tabelle
        End Get
        Set(ByVal Value As String)
            _Tabelle = Value
        End Set
    End Property
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(Value As Integer)
            _FirmenNr = Value
        End Set
    End Property
    Public Property VelvelorDataDir As String
        Get
            Return _VelvelorDataDir
        End Get
        Set(ByVal Value As String)
            _VelvelorDataDir = Value
        End Set
    End Property
    Public Property DBType As String
        Get
            Return _DBType
        End Get
        Set(ByVal Value As String)
            _DBType = Value
        End Set
    End Property
    Public Property SQLServer As String
        Get
            Return _SQLServer
        End Get
        Set(ByVal Value As String)
            _SQLServer = Value
        End Set
    End Property
    Public Property SQLUser As String
        Get
            Return _SQLUser
        End Get
        Set(ByVal Value As String)
            _SQLUser = Value
        End Set
    End Property
    Public Property SQLPassword As String
        Get
            Return _SQLPassword
        End Get
        Set(ByVal Value As String)
            _SQLPassword = Value
        End Set
    End Property

    Public Property AdressArt As String
        Get
            Return _AdressArt
        End Get
        Set(value As String)
            _AdressArt = value
            OnPropertyChanged("AdressArt")
        End Set
    End Property

    Public Property AdressenNurGeänderte As Boolean
        Get
            Return _AdressenNurGeänderte
        End Get
        Set(value As Boolean)
            _AdressenNurGeänderte = value
            OnPropertyChanged("AdressenNurGeänderte")
        End Set
    End Property

    ''' <summary>
    ''' DatumVon and DatumBis are stored independently; nothing here checks that DatumVon does not
    ''' lie after DatumBis.
    ''' </summary>
    Public Property DatumVon As Date
        Get
            Return _DatumVon
        End Get
        Set(value As Date)
            _DatumVon = value
            OnPropertyChanged("DatumVon")
        End Set
    End Property

    Public Property DatumBis As Date
        Get
            Return _DatumBis
        End Get
        Set(value As Date)
            _DatumBis = value
            OnPropertyChanged("DatumBis")
        End Set
    End Property

    Public Property StandardBankKonto As String
        Get
            Return _StandardBankKonto
        End Get
        Set(value As String)
            _StandardBankKonto = value
            OnPropertyChanged("StandardBankKonto")
        End Set
    End Property

    Public Property ZahlungExportieren As Boolean
        Get
            Return _ZahlungExportieren
        End Get
        Set(value As Boolean)
            _ZahlungExportieren = value
            OnPropertyChanged("ZahlungExportieren")
        End Set
    End Property

    Public Property GutschriftExportieren As Boolean
        Get
            Return _GutschriftExportieren
        End Get
        Set(value As Boolean)
            _GutschriftExportieren = value
            OnPropertyChanged("GutschriftExportieren")
        End Set
    End Property

    Public Property MitBelegen As Boolean
        Get
            Return _MitBelegen
        End Get
        Set(value As Boolean)
            _MitBelegen = value
            OnPropertyChanged("MitBelegen")
        End Set
    End Property

    Public Property Festschreibung As Boolean
        Get
            Return _Festschreibung
        End Get
        Set(value As Boolean)
            _Festschreibung = value
            OnPropertyChanged("Festschreibung")
        End Set
    End Property

    Public Property GegenkontoStattLieferantenNr As Boolean
        Get
            Return _GegenkontoStattLieferantenNr
        End Get
        Set(value As Boolean)
            _GegenkontoStattLieferantenNr = value
            OnPropertyChanged("GegenkontoStattLieferantenNr")
        End Set
    End Property

    Public Property LetztesExportDatum As Date
        Get
            Return _LetztesExportDatum
        End Get
        Set(value As Date)
            _LetztesExportDatum = value
            OnPropertyChanged("LetztesExportDatum")
        End Set
    End Property
    Public Property KundenNrNachSachkonto As Boolean
        Get
            Return _KundenNrNachSachkonto
        End Get
        Set(value As Boolean)
            _KundenNrNachSachkonto = value
            OnPropertyChanged("KundenNrNachSachkonto")
        End Set
    End Property
    Public Property BeiSchlussRechnungNurRestbetrag As Boolean
        Get
            Return _BeiSchlussRechnungNurRestbetrag
        End Get
        Set(value As Boolean)
            _BeiSchlussRechnungNurRestbetrag = value
            OnPropertyChanged("BeiSchlussRechnungNurRestbetrag")
        End Set
    End Property
    Public Property KundenNrSachkontoAuffuellen As Boolean
        Get
            Return _KundenNrSachkontoAuffuellen
        End Get
        Set(value As Boolean)
            _KundenNrSachkontoAuffuellen = value
            OnPropertyChanged("KundenNrSachkontoAuffuellen")
        End Set
    End Property

    Public Property UserNr As Integer
        Get
            Return _UserNr
        End Get
        Set(value As Integer)
            _UserNr = value
        End Set
    End Property

    Public Property WDUserDisplayName As String
        Get
            Return _WDUserDisplayName
        End Get
        Set(value As String)
            _WDUserDisplayName = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning OrdnerPfad directly replaces the folder derived in the constructor until the next
    ''' constructor call derives it again.
    ''' </summary>
    Public Property OrdnerPfad As String
        Get
            Return _OrdnerPfad
        End Get
        Set(value As String)
            _OrdnerPfad = value
            OnPropertyChanged("OrdnerPfad")
        End Set
    End Property

    Public Property BuchungstypUebergabe As Boolean
        Get
            Return _BuchungstypUebergabe
        End Get
        Set(value As Boolean)
            _BuchungstypUebergabe = value
            OnPropertyChanged("BuchungstypUebergabe")
        End Set
    End Property

    Public Property Kostenstelle1 As String
        Get
            Return _Kostenstelle1
        End Get
        Set(value As String)
            _Kostenstelle1 = value
            OnPropertyChanged("Kostenstelle1")
        End Set
    End Property

    Public Property Kostenstelle2 As String
        Get
            Return _Kostenstelle2
        End Get
        Set(value As String)
            _Kostenstelle2 = value
            OnPropertyChanged("Kostenstelle2")
        End Set
    End Property

    ''' <summary>
    ''' Assigns the backing fields directly instead of going through the properties, so no
    ''' PropertyChanged is raised for the initial values; because the fields are Shared, this also
    ''' replaces the settings seen through every instance created earlier.
    ''' </summary>
    Public Sub New(DateiPfad As String, ByVal Modus As String, ByVal Tabelle As String, ByVal FirmenNr As Integer, VelvelorDataDir As String, ByVal DBType As String, ByVal SQLServer As String, ByVal SQLUser As String, ByVal SQLPassword As String,
                   ByVal AdressArt As String, ByVal AdressenNurGeänderte As Boolean, DatumVon As Date, DatumBis As Date, ByVal StandardBankKonto As String, ByVal ZahlungExportieren As Boolean, GutschriftExportieren As Boolean,
                   ByVal MitBelegen As Boolean, ByVal Festschreibung As Boolean, GegenkontoStattLieferantenNr As Boolean, ByVal LetztesExportDatum As Date, ByVal KundenNrNachSachkonto As Boolean,
                   ByVal KundenNrSachkontoAuffuellen As Boolean, ByVal BeiSchlussRechnungNurRestbetrag As Boolean, ByVal BuchungstypUebergabe As Boolean, ByVal UserNr As Integer, ByVal WDUserDisplayName As String)
        _DateiPfad = DateiPfad
        ' With DateiPfad C:\Export\daten.csv this yields C:\Export\Ablage on Windows; a bare file
        ' name such as daten.csv has an empty directory name and so yields just the separator
        ' followed by Ablage.
        _OrdnerPfad = IO.Path.GetDirectoryName(DateiPfad) & IO.Path.DirectorySeparatorChar & "Ablage"
        _Modus = Modus
        _Tabelle = Tabelle
        _FirmenNr = FirmenNr
        _VelvelorDataDir = VelvelorDataDir
        _DBType = DBType
        _SQLServer = SQLServer
        _SQLUser = SQLUser
        _SQLPassword = SQLPassword
        _AdressArt = AdressArt
        _AdressenNurGeänderte = AdressenNurGeänderte
        _DatumVon = DatumVon
        _DatumBis = DatumBis
        _StandardBankKonto = StandardBankKonto
        _ZahlungExportieren = ZahlungExportieren
        _GutschriftExportieren = GutschriftExportieren
        _MitBelegen = MitBelegen
        _Festschreibung = Festschreibung
        _GegenkontoStattLieferantenNr = GegenkontoStattLieferantenNr
        _LetztesExportDatum = LetztesExportDatum
        _KundenNrNachSachkonto = KundenNrNachSachkonto
        _KundenNrSachkontoAuffuellen = KundenNrSachkontoAuffuellen
        _BeiSchlussRechnungNurRestbetrag = BeiSchlussRechnungNurRestbetrag
        _BuchungstypUebergabe = BuchungstypUebergabe
        _UserNr = UserNr
        _WDUserDisplayName = WDUserDisplayName
    End Sub
End Class

''' <summary>
''' Both properties are plain read-write, so a result can be created with the default Info severity
''' and raised to Warning or Exception afterwards.
''' </summary>
Public Class AlvaRiaResult
    ''' <summary>
    ''' The last three members are aliases that share the values of the first three, so CommonInfo
    ''' compares equal to Info, and Enum.ToString on such a value may return either name.
    ''' </summary>
    Public Enum enumTypeOfError
        Info = 0
        Warning = 1
        [Exception] = 2
        ' The names the window (098) uses for the same three kinds
        CommonInfo = Info
        Precheck = Warning
        Fatal = [Exception]
    End Enum


    Private _Error As Exception
    Private _TypeOfError As enumTypeOfError

    Public Property [Error] As Exception
        Get
            Return _Error
        End Get
        Set(value As Exception)
            _Error = value
        End Set
    End Property
    Public Property TypeOfError As enumTypeOfError
        Get
            Return _TypeOfError
        End Get
        Set(value As enumTypeOfError)
            _TypeOfError = value
        End Set
    End Property

    ''' <summary>
    ''' penuTypeOfError defaults to Info, so a call with only an exception gives severity Info even
    ''' when that exception is not Nothing.
    ''' </summary>
    Public Sub New(pexception As Exception, Optional penuTypeOfError As enumTypeOfError = enumTypeOfError.Info)
        [Error] = pexception
        TypeOfError = penuTypeOfError
    End Sub
End Class

''' <summary>
''' T is unconstrained, so Data may be any reference or value type, and it holds Nothing or the
''' type's default when the caller passes no real payload.
''' </summary>
Public Class AlvaRiaResult(Of T)
    Inherits AlvaRiaResult

    Private _Data As T
    Public Property Data As T
        Get
            Return _Data
        End Get
        Set(value As T)
            _Data = value
        End Set
    End Property


    ''' <summary>
    ''' Only the exception is forwarded to the base constructor, so TypeOfError is always Info after
    ''' construction and must be set afterwards for a warning or fatal result.
    ''' </summary>
    Public Sub New(pdata As T, pexception As Exception)
        MyBase.New(pexception)

        Data = pdata
    End Sub
End Class
