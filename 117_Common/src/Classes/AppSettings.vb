' Holds one shared set of process-wide values: string and integer identifiers, paths and URLs,
' Boolean switches, a start action, and references to service, settings and helper objects.
' Callers reach it only through the lazily created Instance, because the constructor is private.
' Each property pairs a private field with a name constant, and its setter writes the field and
' then passes that constant to OnPropertyChanged, so listeners learn which value moved. String and
' value-typed setters skip unchanged writes, while object-typed setters notify on every write.
' Nothing here loads, saves or validates values, so readers get exactly what a caller last
' assigned.
Imports System
Imports System.ComponentModel
Imports Calvario.AppLicenseCheck.Contract
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports EvdaVel.Shared.Interfaces
Imports LIC_Check_Interfaces

Namespace Classes

    ''' <summary>
    ''' Process-wide store for user, company, path and service settings. Reach it only through
    ''' Instance; the private constructor blocks any other copy. Every setter reports through
    ''' OnPropertyChanged from PropertyChangedBase, so bound views refresh.
    ''' </summary>
    Public Class AppSettings : Inherits PropertyChangedBase

        '-------------------------------------------------------------------------------'

        Public Const AdresseNrPropertyName As String = "AdresseNr"
        ''' <summary>
        ''' Each constant must equal its property's name exactly, because it is the name sent with
        ''' the change notification. Bindings and handlers that match on the name miss changes if a
        ''' property is renamed without its constant.
        ''' </summary>
        Public Const AppLicenseCheckerPropertyName As String = "AppLicenseChecker"
        ''' <summary>
        ''' The constants are public, so code outside the class can compare the name in a change
        ''' event against them instead of repeating the literal text.
        ''' </summary>
        Public Const AuftragNrPropertyName As String = "AuftragNr"
        Public Const BenutzeOutlookPropertyName As String = "BenutzeOutlook"
        Public Const BenutzerNrPropertyName As String = "BenutzerNr"
        Public Const BenutzerPropertyName As String = "Benutzer"
        Public Const BetaBildEditorPropertyName As String = "BetaBildEditor"
        Public Const BetaThumbUploadPropertyName As String = "BetaThumbUpload"
        Public Const BetaUnterschriftenServerPropertyName As String = "BetaUnterschriftenServer"
        Public Const EvdaVelServicePropertyName As String = "EvdaVelService"
        Public Const CalvarioKundenNrPropertyName As String = "CalvarioKundenNr"
        Public Const ComputerUserSettingsPropertyName As String = "ComputerUserSettings"
        Public Const DataAccessPropertyName As String = "DataAccess"
        Public Const DateiformatFilterPropertyName As String = "DateiformatFilter"
        Public Const DokuAppWebServiceBaseUrlPropertyName As String = "DokuAppWebServiceBaseUrl"
        Public Const DokumentenSuchePropertyName As String = "DokumentenSuche"
        Public Const DruckListenPropertyName As String = "DruckListen"
        Public Const EinstellungenPropertyName As String = "Einstellungen"
        Public Const FensterTitelPropertyName As String = "FensterTitel"
        Public Const FirmenNrPropertyName As String = "FirmenNr"
        Public Const KategorieNrPropertyName As String = "KategorieNr"
        Public Const LizenzierungPropertyName As String = "Lizenzierung"
        Public Const MailAutoImportDeaktiviertPropertyName As String = "MailAutoImportDeaktiviert"
        Public Const MailUeberwachungBenutzerSpezPropertyName As String = "MailUeberwachungBenutzerSpez"
        Public Const MitarbeiterNrPropertyName As String = "MitarbeiterNr"
        Public Const OnlineUnterschriftWebServiceBaseUrlPropertyName As String = "OnlineUnterschriftWebServiceBaseUrl"
        Public Const OutlookHelperPropertyName As String = "OutlookHelper"
        Public Const PASEinstellungenPropertyName As String = "PASEinstellungen"
        Public Const StartAktionPropertyName As String = "StartAktion"
        Public Const SuchergebnisDateipfadPropertyName As String = "SuchergebnisDateipfad"
        Public Const SynchroServicePropertyName As String = "SynchroService"
        Public Const TelerikThemePropertyName As String = "TelerikTheme"
        Public Const TempPathPropertyName As String = "TempPath"
        Public Const VorlagenSuchePropertyName As String = "VorlagenSuche"
        Public Const VelvelorClientPathPropertyName As String = "VelvelorClientPath"
        Public Const VelvelorDokuPathPropertyName As String = "VelvelorDokuPath"
        Public Const VelvelorKonfigFilePathPropertyName As String = "VelvelorKonfigFilePath"
        Public Const VelvelorServerPathPropertyName As String = "VelvelorServerPath"
        Public Const VelvelorUserSettingsPropertyName As String = "VelvelorUserSettings"
        Public Const ZwischenablageErlaubtPropertyName As String = "ZwischenablageErlaubt"

        '-------------------------------------------------------------------------------'

#Region "Fields"

        ''' <summary>
        ''' String fields start as empty strings, so getters never return Nothing before a first
        ''' assignment. A caller can still store Nothing through a setter.
        ''' </summary>
        Private _AdresseNr As String = ""
        ''' <summary>
        ''' This field has no initializer, yet a VB reference field still starts as Nothing. Before
        ''' the first assignment, AppLicenseChecker therefore reads exactly like the fields declared
        ''' with = Nothing.
        ''' </summary>
        Private _AppLicenseChecker As IAppLicenseChecker
        Private _AuftragNr As String = ""
        ''' <summary>
        ''' Boolean switches start False. Writing False before any True never notifies, so a
        ''' listener sees a first event only when a caller turns the switch on.
        ''' </summary>
        Private _BenutzeOutlook As Boolean = False
        ''' <summary>
        ''' Starts as Nothing, and the Benutzer getter returns Nothing until a caller assigns a
        ''' VelvelorPasswd object.
        ''' </summary>
        Private _Benutzer As VelvelorPasswd
        ''' <summary>
        ''' Numeric ids start at 0. A first assignment of 0 raises no notification because the value
        ''' does not change.
        ''' </summary>
        Private _BenutzerNr As Integer = 0
        Private _BetaBildEditor As Boolean = False
        Private _BetaThumbUpload As Boolean = False
        Private _BetaUnterschriftenServer As Boolean = False
        ''' <summary>
        ''' Service, settings and helper references stay Nothing until assigned, so readers must
        ''' check for Nothing.
        ''' </summary>
        Private _EvdaVelService As IEvdaVelServiceClient = Nothing
        Private _CalvarioKundenNr As String = ""
        ''' <summary>
        ''' ComputerUserSettings and VelvelorUserSettings share the ISettings type but are two
        ''' independent fields. Assigning one leaves the other untouched and raises only its own
        ''' name.
        ''' </summary>
        Private _ComputerUserSettings As ISettings
        ''' <summary>
        ''' Has no initializer, so code that reads DataAccess before setup gets Nothing back from
        ''' the getter rather than an exception.
        ''' </summary>
        Private _DataAccess As DataAccess
        Private _DateiformatFilter As String = ""
        Private _DokuAppWebServiceBaseUrl As String = ""
        Private _DokumentenSuche As Boolean = False
        ''' <summary>
        ''' Holds a view model reference. Replacing it raises DruckListen, but changes made inside
        ''' the held object raise nothing through this class, which does not subscribe to it.
        ''' </summary>
        Private _DruckListen As ReportFilesViewModel = Nothing
        Private _Einstellungen As XWinArchivDMSGlobalEinstellungen = Nothing
        Private _FensterTitel As String = ""
        Private _FirmenNr As Integer = 0
        ''' <summary>
        ''' Unlike the other string fields, this one starts as Nothing. String.Equals(Nothing, "")
        ''' is False, so assigning an empty string the first time still raises a change.
        ''' </summary>
        Private _KategorieNr As String = Nothing
        Private _Lizenzierung As ILizenzierung = Nothing
        Private _MailAutoImportDeaktiviert As Boolean = False
        Private _MailUeberwachungBenutzerSpez As Boolean = False
        ''' <summary>
        ''' Stored as text, unlike BenutzerNr and FirmenNr. Its setter compares with String.Equals,
        ''' so changing "007" to "7" counts as a change and notifies.
        ''' </summary>
        Private _MitarbeiterNr As String = ""
        Private _OnlineUnterschriftWebServiceBaseUrl As String = ""
        ''' <summary>
        ''' Has no initializer, so it is Nothing until assigned. It is independent of the
        ''' BenutzeOutlook flag, and setting either one leaves the other as it was.
        ''' </summary>
        Private _OutlookHelper As OutlookHelper
        Private _PASEinstellungen As XPASGlobalEinstellungen = Nothing
        ''' <summary>
        ''' Enum values are KeineAktion = 0, MailAutoImport = 1 and MailOrdnerAuswahl = 2. A start
        ''' action therefore counts as unset when it equals 0.
        ''' </summary>
        Private _StartAktion As Aktionen = Aktionen.KeineAktion
        Private _SuchergebnisDateipfad As String = ""
        Private _SynchroService As ISynchroService = Nothing
        Private _TelerikTheme As String = ""
        ''' <summary>
        ''' Paths are stored exactly as given. No setter checks, trims or normalises them, so a
        ''' trailing separator or an empty path reaches readers unchanged.
        ''' </summary>
        Private _TempPath As String = ""
        Private _VorlagenSuche As Boolean = False
        ''' <summary>
        ''' The four Velvelor path fields are independent strings, and none is derived from another.
        ''' Changing VelvelorServerPath does not touch the client, document or config-file path.
        ''' </summary>
        Private _VelvelorClientPath As String = ""
        Private _VelvelorDokuPath As String = ""
        Private _VelvelorKonfigFilePath As String = ""
        Private _VelvelorServerPath As String = ""
        Private _VelvelorUserSettings As ISettings
        Private _ZwischenablageErlaubt As Boolean = False

#End Region

#Region "Public Properties"

        ''' <summary>AdresseNr</summary>
        Public Property AdresseNr As String
            Get
                ' Returns the field as stored: "" until the first assignment, or Nothing if a
                ' caller later assigned Nothing.
                Return Me._AdresseNr
            End Get
            Set(value As String)
                ' Ordinal, case-sensitive compare. "a1" to "A1" counts as a change and notifies,
                ' while equal text or Nothing to Nothing exits silently. Nothing and "" are
                ' treated as different.
                If String.Equals(value, Me._AdresseNr) Then Exit Property
                ' Reached only when the equality test failed, so each stored change produces
                ' exactly one notification.
                Me._AdresseNr = value
                ' The notification fires after the field is written, so a handler reading
                ' AdresseNr already sees the new value.
                Me.OnPropertyChanged(AdresseNrPropertyName)
            End Set
        End Property

        ''' <summary>AppLicenseChecker</summary>
        Public Property AppLicenseChecker As IAppLicenseChecker
            Get
                ' Returns Nothing until a checker is assigned, so callers must test the result
                ' before calling into it.
                Return Me._AppLicenseChecker
            End Get
            Set(value As IAppLicenseChecker)
                ' Reference-typed setters have no equality check. Assigning the same instance
                ' again still raises PropertyChanged, so handlers must tolerate repeated
                ' notifications.
                Me._AppLicenseChecker = value
                ' Also raised when value is Nothing, so clearing the checker is reported the same
                ' way as setting one.
                Me.OnPropertyChanged(AppLicenseCheckerPropertyName)
            End Set
        End Property

        ''' <summary>AuftragNr</summary>
        Public Property AuftragNr As String
            Get
                Return Me._AuftragNr
            End Get
            Set(value As String)
                ' Worked case: the field holds "" and value is "4711". They differ, so the field
                ' becomes "4711" and AuftragNr is announced. Assigning "4711" again leaves at this
                ' check with no event.
                If String.Equals(value, Me._AuftragNr) Then Exit Property
                Me._AuftragNr = value
                Me.OnPropertyChanged(AuftragNrPropertyName)
            End Set
        End Property

        ''' <summary>BenutzeOutlook</summary>
        Public Property BenutzeOutlook As Boolean
            Get
                Return Me._BenutzeOutlook
            End Get
            Set(value As Boolean)
                ' Value-typed setters notify only on a real change, so repeated writes of the same
                ' value stay silent.
                If Not Me._BenutzeOutlook = value Then
                    ' Worked case: the field is False and value is True. The test passes, the
                    ' field flips and one event fires. A second True finds them equal and does
                    ' nothing.
                    Me._BenutzeOutlook = value
                    Me.OnPropertyChanged(BenutzeOutlookPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Benutzer</summary>
        Public Property Benutzer As VelvelorPasswd
            Get
                Return Me._Benutzer
            End Get
            Set(value As VelvelorPasswd)
                ' Benutzer and BenutzerNr are separate fields. Setting one does not update the
                ' other.
                Me._Benutzer = value
                ' Fires even when the same VelvelorPasswd instance is assigned again, because no
                ' comparison comes before it.
                Me.OnPropertyChanged(BenutzerPropertyName)
            End Set
        End Property

        ''' <summary>BenutzerNr</summary>
        Public Property BenutzerNr As Integer
            Get
                ' Returns 0 until set. There is no separate unset marker, so a never-assigned
                ' BenutzerNr cannot be told apart from one explicitly set to 0.
                Return Me._BenutzerNr
            End Get
            Set(value As Integer)
                ' Only the numeric value counts: 0 to 0 stays silent, while 0 to 12 stores 12 and
                ' notifies BenutzerNr.
                If Not Me._BenutzerNr = value Then
                    Me._BenutzerNr = value
                    Me.OnPropertyChanged(BenutzerNrPropertyName)
                End If
            End Set
        End Property

        ''' <summary>BetaBildEditor</summary>
        Public Property BetaBildEditor As Boolean
            Get
                Return Me._BetaBildEditor
            End Get
            Set(value As Boolean)
                ' BetaBildEditor, BetaThumbUpload and BetaUnterschriftenServer are three separate
                ' flags. Turning one on neither changes the others nor raises their names.
                If Not Me._BetaBildEditor = value Then
                    Me._BetaBildEditor = value
                    Me.OnPropertyChanged(BetaBildEditorPropertyName)
                End If
            End Set
        End Property

        ''' <summary>BetaThumbUpload</summary>
        Public Property BetaThumbUpload As Boolean
            Get
                Return Me._BetaThumbUpload
            End Get
            Set(value As Boolean)
                If Not Me._BetaThumbUpload = value Then
                    Me._BetaThumbUpload = value
                    Me.OnPropertyChanged(BetaThumbUploadPropertyName)
                End If
            End Set
        End Property

        ''' <summary>BetaUnterschriftenServer</summary>
        Public Property BetaUnterschriftenServer As Boolean
            Get
                Return Me._BetaUnterschriftenServer
            End Get
            Set(value As Boolean)
                If Not Me._BetaUnterschriftenServer = value Then
                    Me._BetaUnterschriftenServer = value
                    Me.OnPropertyChanged(BetaUnterschriftenServerPropertyName)
                End If
            End Set
        End Property

        ''' <summary>EvdaVelService</summary>
        Public Property EvdaVelService As IEvdaVelServiceClient
            Get
                ' Returns Nothing until a client is assigned, so callers must check before calling
                ' into it.
                Return Me._EvdaVelService
            End Get
            Set(value As IEvdaVelServiceClient)
                ' Only the reference is swapped. The previous client object is neither closed nor
                ' disposed by this setter.
                Me._EvdaVelService = value
                Me.OnPropertyChanged(EvdaVelServicePropertyName)
            End Set
        End Property

        ''' <summary>CalvarioKundenNr</summary>
        Public Property CalvarioKundenNr As String
            Get
                Return Me._CalvarioKundenNr
            End Get
            Set(value As String)
                ' Uses the same ordinal compare as AdresseNr, so a customer number that differs
                ' only in case or in a trailing space counts as new and notifies.
                If String.Equals(value, Me._CalvarioKundenNr) Then Exit Property
                Me._CalvarioKundenNr = value
                Me.OnPropertyChanged(CalvarioKundenNrPropertyName)
            End Set
        End Property

        ''' <summary>ComputerUserSettings</summary>
        Public Property ComputerUserSettings As ISettings
            Get
                Return Me._ComputerUserSettings
            End Get
            Set(value As ISettings)
                ' Swaps the settings object as a whole. Listeners get one ComputerUserSettings
                ' event, not one per setting inside it.
                Me._ComputerUserSettings = value
                Me.OnPropertyChanged(ComputerUserSettingsPropertyName)
            End Set
        End Property

        ''' <summary>DataAccess</summary>
        Public Property DataAccess As DataAccess
            Get
                Return Me._DataAccess
            End Get
            Set(value As DataAccess)
                ' Assigning Nothing is accepted and announced, after which every later reader of
                ' DataAccess receives Nothing.
                Me._DataAccess = value
                Me.OnPropertyChanged(DataAccessPropertyName)
            End Set
        End Property

        ''' <summary>DateiformatFilter</summary>
        Public Property DateiformatFilter As String
            Get
                Return Me._DateiformatFilter
            End Get
            Set(value As String)
                ' The filter text is stored without being parsed. An empty string is a valid
                ' stored value and differs from Nothing, so switching between the two notifies.
                If String.Equals(value, Me._DateiformatFilter) Then Exit Property
                Me._DateiformatFilter = value
                Me.OnPropertyChanged(DateiformatFilterPropertyName)
            End Set
        End Property

        ''' <summary>DokuAppWebServiceBaseUrl</summary>
        Public Property DokuAppWebServiceBaseUrl As String
            Get
                Return Me._DokuAppWebServiceBaseUrl
            End Get
            Set(value As String)
                If String.Equals(value, Me._DokuAppWebServiceBaseUrl) Then Exit Property
                Me._DokuAppWebServiceBaseUrl = value
                Me.OnPropertyChanged(DokuAppWebServiceBaseUrlPropertyName)
            End Set
        End Property

        ''' <summary>DokumentenSuche</summary>
        Public Property DokumentenSuche As Boolean
            Get
                Return Me._DokumentenSuche
            End Get
            Set(value As Boolean)
                ' DokumentenSuche and VorlagenSuche are separate flags, and setting one never
                ' changes the other.
                If Not Me._DokumentenSuche = value Then
                    Me._DokumentenSuche = value
                    Me.OnPropertyChanged(DokumentenSuchePropertyName)
                End If
            End Set
        End Property

        ''' <summary>DruckListen</summary>
        Public Property DruckListen As ReportFilesViewModel
            Get
                Return Me._DruckListen
            End Get
            Set(value As ReportFilesViewModel)
                ' Reference assignment only. The same ReportFilesViewModel assigned twice raises
                ' DruckListen twice.
                Me._DruckListen = value
                Me.OnPropertyChanged(DruckListenPropertyName)
            End Set
        End Property

        ''' <summary>Einstellungen</summary>
        Public Property Einstellungen As XWinArchivDMSGlobalEinstellungen
            Get
                Return Me._Einstellungen
            End Get
            Set(value As XWinArchivDMSGlobalEinstellungen)
                ' The whole settings object is replaced at once, and readers holding the old
                ' reference keep seeing the old object.
                Me._Einstellungen = value
                Me.OnPropertyChanged(EinstellungenPropertyName)
            End Set
        End Property

        ''' <summary>FensterTitel</summary>
        Public Property FensterTitel As String
            Get
                Return Me._FensterTitel
            End Get
            Set(value As String)
                ' The window title is only stored here and announced under FensterTitel. Any view
                ' showing it must listen for that name to pick up the new text.
                If String.Equals(value, Me._FensterTitel) Then Exit Property
                Me._FensterTitel = value
                Me.OnPropertyChanged(FensterTitelPropertyName)
            End Set
        End Property

        ''' <summary>FirmenNr</summary>
        Public Property FirmenNr As Integer
            Get
                Return Me._FirmenNr
            End Get
            Set(value As Integer)
                ' Worked case: 0 to 3 stores 3 and notifies FirmenNr, while 3 to 3 leaves the
                ' field and listeners untouched.
                If Not Me._FirmenNr = value Then
                    Me._FirmenNr = value
                    Me.OnPropertyChanged(FirmenNrPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shared backing field for the single instance. Nothing in this class resets it, so the
        ''' first object lives for the rest of the process.
        ''' </summary>
        Private Shared _Instance As AppSettings

        ''' <summary>Use only this Singleton</summary>
        Public Shared ReadOnly Property Instance() As AppSettings
            Get
                ' Created lazily on the first read and returned unchanged afterwards. The test and
                ' the assignment run without a lock.
                If IsNothing(_Instance) Then
                    ' Calling the private constructor is allowed here because this code sits
                    ' inside the class. Outside callers cannot call it, so this line is the only
                    ' place an instance is created.
                    _Instance = New AppSettings()
                End If
                ' After the first read, this returns the same reference every time. A value
                ' written through one caller's Instance is therefore visible to every other
                ' caller.
                Return _Instance
            End Get
        End Property

        ''' <summary>Sammlung von Aktionen für den WinArchivDMS-Start</summary>
        Public Enum Aktionen
            ''' <summary>Keine Aktion</summary>
            KeineAktion = 0
            ''' <summary>Automatischen Mail-Import durchführen</summary>
            MailAutoImport
            ''' <summary>Mails oder Ordner auswählen</summary>
            MailOrdnerAuswahl
        End Enum

        ''' <summary>KategorieNr</summary>
        Public Property KategorieNr As String
            Get
                ' Unlike the other string getters, this one returns Nothing until the first
                ' assignment. Callers must check for Nothing before using string members on the
                ' result.
                Return Me._KategorieNr
            End Get
            Set(value As String)
                ' Trace: the field is Nothing and value is "". String.Equals returns False, so the
                ' field becomes "" and KategorieNr is raised. A second "" now matches and exits
                ' silently.
                If String.Equals(value, Me._KategorieNr) Then Exit Property
                Me._KategorieNr = value
                Me.OnPropertyChanged(KategorieNrPropertyName)
            End Set
        End Property

        ''' <summary>Lizenzierung</summary>
        Public Property Lizenzierung As ILizenzierung
            Get
                ' Returns Nothing until a licensing object is assigned.
                Return Me._Lizenzierung
            End Get
            Set(value As ILizenzierung)
                ' No equality check, so re-assigning the same ILizenzierung object notifies again.
                Me._Lizenzierung = value
                Me.OnPropertyChanged(LizenzierungPropertyName)
            End Set
        End Property

        ''' <summary>MailAutoImportDeaktiviert</summary>
        Public Property MailAutoImportDeaktiviert As Boolean
            Get
                Return Me._MailAutoImportDeaktiviert
            End Get
            Set(value As Boolean)
                ' Independent of StartAktion. Setting this True leaves StartAktion as it was, even
                ' when that holds MailAutoImport.
                If Not Me._MailAutoImportDeaktiviert = value Then
                    Me._MailAutoImportDeaktiviert = value
                    Me.OnPropertyChanged(MailAutoImportDeaktiviertPropertyName)
                End If
            End Set
        End Property

        ''' <summary>MailUeberwachungBenutzerSpez</summary>
        Public Property MailUeberwachungBenutzerSpez As Boolean
            Get
                Return Me._MailUeberwachungBenutzerSpez
            End Get
            Set(value As Boolean)
                ' Worked case: True to False stores False and notifies. Writing False again is
                ' skipped.
                If Not Me._MailUeberwachungBenutzerSpez = value Then
                    Me._MailUeberwachungBenutzerSpez = value
                    Me.OnPropertyChanged(MailUeberwachungBenutzerSpezPropertyName)
                End If
            End Set
        End Property

        ''' <summary>MitarbeiterNr</summary>
        Public Property MitarbeiterNr As String
            Get
                Return Me._MitarbeiterNr
            End Get
            Set(value As String)
                If String.Equals(value, Me._MitarbeiterNr) Then Exit Property
                Me._MitarbeiterNr = value
                Me.OnPropertyChanged(MitarbeiterNrPropertyName)
            End Set
        End Property

        ''' <summary>OnlineUnterschriftWebServiceBaseUrl</summary>
        Public Property OnlineUnterschriftWebServiceBaseUrl As String
            Get
                Return Me._OnlineUnterschriftWebServiceBaseUrl
            End Get
            Set(value As String)
                ' Stored verbatim, like DokuAppWebServiceBaseUrl. The two URL properties are
                ' separate fields and never copy from each other.
                If String.Equals(value, Me._OnlineUnterschriftWebServiceBaseUrl) Then Exit Property
                Me._OnlineUnterschriftWebServiceBaseUrl = value
                Me.OnPropertyChanged(OnlineUnterschriftWebServiceBaseUrlPropertyName)
            End Set
        End Property

        ''' <summary>OutlookHelper</summary>
        Public Property OutlookHelper As OutlookHelper
            Get
                Return Me._OutlookHelper
            End Get
            Set(value As OutlookHelper)
                ' Reference assignment with no comparison. Clearing it to Nothing is announced
                ' like any other value.
                Me._OutlookHelper = value
                Me.OnPropertyChanged(OutlookHelperPropertyName)
            End Set
        End Property

        ''' <summary>PASEinstellungen</summary>
        Public Property PASEinstellungen As XPASGlobalEinstellungen
            Get
                Return Me._PASEinstellungen
            End Get
            Set(value As XPASGlobalEinstellungen)
                ' Replaces the PAS settings object as a unit, independently of Einstellungen.
                Me._PASEinstellungen = value
                Me.OnPropertyChanged(PASEinstellungenPropertyName)
            End Set
        End Property

        ''' <summary>StartAktion</summary>
        Public Property StartAktion As Aktionen
            Get
                ' Returns KeineAktion until a caller assigns another action.
                Return Me._StartAktion
            End Get
            Set(value As Aktionen)
                ' Enum values compare by their underlying number. KeineAktion (0) to
                ' MailOrdnerAuswahl (2) stores and notifies, while assigning 2 again stays silent.
                ' A number outside the three names, such as CType(5, Aktionen), is stored too,
                ' since nothing checks the range.
                If Not Me._StartAktion = value Then
                    Me._StartAktion = value
                    Me.OnPropertyChanged(StartAktionPropertyName)
                End If
            End Set
        End Property

        ''' <summary>SuchergebnisDateipfad</summary>
        Public Property SuchergebnisDateipfad As String
            Get
                Return Me._SuchergebnisDateipfad
            End Get
            Set(value As String)
                ' The path is stored as text only. The setter neither checks that it exists nor
                ' creates it.
                If String.Equals(value, Me._SuchergebnisDateipfad) Then Exit Property
                Me._SuchergebnisDateipfad = value
                Me.OnPropertyChanged(SuchergebnisDateipfadPropertyName)
            End Set
        End Property

        ''' <summary>SynchroService</summary>
        Public Property SynchroService As ISynchroService
            Get
                Return Me._SynchroService
            End Get
            Set(value As ISynchroService)
                ' Reference assignment. The previous service object is simply dropped from this
                ' field.
                Me._SynchroService = value
                Me.OnPropertyChanged(SynchroServicePropertyName)
            End Set
        End Property

        ''' <summary>TelerikTheme</summary>
        Public Property TelerikTheme As String
            Get
                Return Me._TelerikTheme
            End Get
            Set(value As String)
                ' Theme names compare case-sensitively, so a name that differs only in letter case
                ' counts as a change and notifies TelerikTheme.
                If String.Equals(value, Me._TelerikTheme) Then Exit Property
                Me._TelerikTheme = value
                Me.OnPropertyChanged(TelerikThemePropertyName)
            End Set
        End Property

        ''' <summary>TempPath</summary>
        Public Property TempPath As String
            Get
                Return Me._TempPath
            End Get
            Set(value As String)
                ' Worked case: going from "C:\Temp" to "C:\Temp\" fails the equality test, so the
                ' new text is stored and TempPath is announced even though both name the same
                ' folder.
                If String.Equals(value, Me._TempPath) Then Exit Property
                Me._TempPath = value
                Me.OnPropertyChanged(TempPathPropertyName)
            End Set
        End Property

        ''' <summary>VorlagenSuche</summary>
        Public Property VorlagenSuche As Boolean
            Get
                Return Me._VorlagenSuche
            End Get
            Set(value As Boolean)
                ' Worked case: False to True notifies VorlagenSuche once, and DokumentenSuche
                ' keeps its own value.
                If Not Me._VorlagenSuche = value Then
                    Me._VorlagenSuche = value
                    Me.OnPropertyChanged(VorlagenSuchePropertyName)
                End If
            End Set
        End Property

        ''' <summary>VelvelorClientPath</summary>
        Public Property VelvelorClientPath As String
            Get
                Return Me._VelvelorClientPath
            End Get
            Set(value As String)
                ' The client path is stored as text only. Readers that combine it with file names
                ' get whatever separator the caller supplied.
                If String.Equals(value, Me._VelvelorClientPath) Then Exit Property
                Me._VelvelorClientPath = value
                Me.OnPropertyChanged(VelvelorClientPathPropertyName)
            End Set
        End Property

        ''' <summary>VelvelorDokuPath</summary>
        Public Property VelvelorDokuPath As String
            Get
                Return Me._VelvelorDokuPath
            End Get
            Set(value As String)
                If String.Equals(value, Me._VelvelorDokuPath) Then Exit Property
                Me._VelvelorDokuPath = value
                Me.OnPropertyChanged(VelvelorDokuPathPropertyName)
            End Set
        End Property

        ''' <summary>VelvelorKonfigFilePath</summary>
        Public Property VelvelorKonfigFilePath As String
            Get
                Return Me._VelvelorKonfigFilePath
            End Get
            Set(value As String)
                ' Only the path text is kept. The setter neither checks that the file exists nor
                ' reads it.
                If String.Equals(value, Me._VelvelorKonfigFilePath) Then Exit Property
                Me._VelvelorKonfigFilePath = value
                Me.OnPropertyChanged(VelvelorKonfigFilePathPropertyName)
            End Set
        End Property

        ''' <summary>VelvelorServerPath</summary>
        Public Property VelvelorServerPath As String
            Get
                Return Me._VelvelorServerPath
            End Get
            Set(value As String)
                If String.Equals(value, Me._VelvelorServerPath) Then Exit Property
                Me._VelvelorServerPath = value
                Me.OnPropertyChanged(VelvelorServerPathPropertyName)
            End Set
        End Property

        ''' <summary>VelvelorUserSettings</summary>
        Public Property VelvelorUserSettings As ISettings
            Get
                Return Me._VelvelorUserSettings
            End Get
            Set(value As ISettings)
                ' Swaps the reference and raises VelvelorUserSettings, even when the same
                ' ISettings object is assigned again.
                Me._VelvelorUserSettings = value
                Me.OnPropertyChanged(VelvelorUserSettingsPropertyName)
            End Set
        End Property

        ''' <summary>ZwischenablageErlaubt</summary>
        Public Property ZwischenablageErlaubt As Boolean
            Get
                Return Me._ZwischenablageErlaubt
            End Get
            Set(value As Boolean)
                ' Worked case: False to True stores True and notifies ZwischenablageErlaubt, while
                ' repeated True writes stay silent.
                If Not Me._ZwischenablageErlaubt = value Then
                    Me._ZwischenablageErlaubt = value
                    Me.OnPropertyChanged(ZwischenablageErlaubtPropertyName)
                End If
            End Set
        End Property

#End Region

        ''' <summary>Use only this Singleton</summary>
        Private Sub New()

        End Sub

    End Class

End Namespace
