' Models one program module as a single integer number and derives everything else from it. The
' getter for ModulEnum maps that number to an EnumModul member, and each other read-only property
' passes ModulEnum to a matching shared lookup function. The shared functions treat an enum value
' as main-module number times 100 plus sub-module number. A value that is a multiple of 100 is
' therefore a main module, and any other value belongs to the main module given by integer
' division. Display name, program file, folder, registry key name and setup ini file name are
' hard-coded per member in Select Case tables, and each table has its own fallback for members it
' does not list.
Option Explicit On
Option Strict On


Namespace Common.Classes


''' <summary>
''' Modul-Klasse (als Model für Klassen, die ein Objekt darstellen)
''' </summary>
Public Class Modul

#Region "Variablen"

    ''' ----------------------------------------------------------------------------------------------------
    Private _ModulNr As Integer
#End Region

#Region "Properties"

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IstHauptModul() As Boolean
        Get
            Return GetIstHauptModul(ModulEnum)
        End Get
    End Property

    ''' <summary>
    ''' Reading goes through Enum.IsDefined, so a ModulNr with no matching member reads back as
    ''' Unbekannt while ModulNr itself keeps the raw number. Writing stores the member's integer
    ''' without any check, so an undefined value cast to EnumModul is stored unchanged and then
    ''' reads back as Unbekannt.
    ''' </summary>
    Public Property ModulEnum() As EnumModul
        Get
            If [Enum].IsDefined(GetType(EnumModul), ModulNr) Then
                Return CType(ModulNr, EnumModul)
            Else
                Return EnumModul.Unbekannt
            End If
        End Get
        Set(ByVal value As EnumModul)
            ModulNr = CInt(value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property ModulName() As String
        Get
            Return GetModulName(ModulEnum)
        End Get
    End Property

    ''' <summary>
    ''' ModulNr holds the only state of the class; every other property is computed from it again on
    ''' each read.
    ''' </summary>
    Public Property ModulNr() As Integer
        Get
            Return _ModulNr
        End Get
        Set(ByVal value As Integer)
            _ModulNr = value
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property ProgramFileName() As String
        Get
            ' GetProgramFileName throws ArgumentException for members it does not list, Unbekannt
            ' included, so reading this on a cleared or unknown module fails instead of returning
            ' an empty string.
            Return GetProgramFileName(ModulEnum)
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property ProgramFolder() As String
        Get
            Return GetProgramFolder(ModulEnum)
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property RegKeyProgramPath() As String
        Get
            Return GetProgramKey(ModulEnum)
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property SetupIniFileName() As String
        Get
            Return GetSetupIniFileName(ModulEnum)
        End Get
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Clear makes the starting state explicitly Unbekannt rather than relying on the field's
    ''' default value of zero.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Stores the member's number directly without calling Clear; the value is not validated here.
    ''' </summary>
    Public Sub New(ByVal penuModul As EnumModul)
        ModulEnum = penuModul
    End Sub
#End Region

#Region "Operator extensions"

    ''' <summary>
    ''' Defined as the negation of =, so the two operators always agree.
    ''' </summary>
    Public Shared Operator <>(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean
        Return (pModul1 = pModul2) = False
    End Operator

    ''' <summary>
    ''' Equality compares ModulEnum, not ModulNr. Two objects holding different numbers that are
    ''' both undefined in EnumModul both read as Unbekannt and therefore compare equal.
    ''' </summary>
    Public Shared Operator =(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean
        If pModul1.ModulEnum <> pModul2.ModulEnum Then Return False
        Return True
    End Operator
#End Region

#Region "Methods"

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub Clear()
        ModulEnum = EnumModul.Unbekannt
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub Copy(ByVal pSource As Modul)
        ' Copies the raw number rather than ModulEnum, so an undefined number is carried over
        ' unchanged instead of being turned into Unbekannt.
        ModulNr = pSource.ModulNr
    End Sub
#End Region

#Region "Shared"

    Public Shared Function GetHauptModulEnums() As List(Of EnumModul)
        Dim lstModulEnums As New List(Of EnumModul)

        ' GetModulEnums lists members in Enum.GetValues order, which sorts by numeric value, so
        ' main modules come out in ascending number order.
        For Each enuModul As EnumModul In GetModulEnums()
            If GetIstHauptModul(enuModul) = True Then
                lstModulEnums.Add(enuModul)
            End If
        Next

        Return lstModulEnums
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetHauptModulNr(ByVal penuModul As EnumModul) As Integer
        ' Integer division by 100 strips the sub-module part: 1203 gives 12, and the main-module
        ' value 1200 gives 12 as well.
        Return CInt(penuModul) \ 100
    End Function

    Public Shared Function GetIstHauptModul(ByVal penuModulEnum As EnumModul) As Boolean
        ' Unbekannt is rejected by name before the arithmetic test, so it is never a main module,
        ' whatever its number is.
        If penuModulEnum = EnumModul.Unbekannt Then Return False
        Dim intNr As Integer = CInt(penuModulEnum)
        ' A value is a main module when its last two decimal digits are zero, e.g. 1200 is one and
        ' 1203 is not.
        Return ((intNr Mod 100) = 0)
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetModulEnumByNr(ByVal pintHauptModulNr As Integer, _
                                            ByVal pintUnterModulNr As Integer) As EnumModul
        ' Combines the parts as main * 100 + sub, e.g. (12, 3) gives 1203. A sub-module number of
        ' 100 or more spills into the main part, so (12, 103) gives 1303, the same as (13, 3).
        Dim intNr As Integer = pintHauptModulNr * 100 + pintUnterModulNr
        ' Combinations that are not an EnumModul member yield Unbekannt instead of an undefined
        ' cast value.
        If Not [Enum].IsDefined(GetType(EnumModul), intNr) Then Return EnumModul.Unbekannt
        Return CType(intNr, EnumModul)
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetModulEnums() As List(Of EnumModul)
        ' Enum.GetValues returns every member, Unbekannt included, so callers filter as needed.
        Return [Enum].GetValues(GetType(EnumModul)).Cast(Of EnumModul)().ToList()
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetModulName(ByVal penuModul As EnumModul) As String
        ' Members not listed below, Unbekannt included, fall through the Select Case and get this
        ' empty string.
        Dim strModulName As String = ""

        Select Case penuModul
            Case EnumModul.VelveLor : strModulName = "VelveLor"
            Case EnumModul.GAEB : strModulName = "GAEB-Schnittstelle"
            Case EnumModul.ProjektHolzliste : strModulName = "Projekt-Holzliste"
            Case EnumModul.VelveLorStandard : strModulName = "Velvelor Standard"
            Case EnumModul.Outlook : strModulName = "Outlook-Anbindung"
            Case EnumModul.Mareon : strModulName = "Mareon-Schnittstelle"
            Case EnumModul.VariantenRechnung : strModulName = "Variantenrechnung"
            Case EnumModul.OeNorm : strModulName = "ÖNorm"
            Case EnumModul.BRZSchnittstelle : strModulName = "BRZ-Schnittstelle"
            Case EnumModul.WinCAD3DImport : strModulName = "WinCAD 3D Datenimport"
            Case EnumModul.GBG : strModulName = "GBG-Schnittstelle"
            Case EnumModul.GoBD : strModulName = "GoBD-Schnittstelle"
            Case EnumModul.Akkordlohn : strModulName = "Akkordlohn für Nachkalkulation"
            Case EnumModul.CaldeCalc : strModulName = "CaldeCalc"
            Case EnumModul.ChefInfoSystem : strModulName = "ChefInfoSystem"
            Case EnumModul.CalvarioApp : strModulName = "Calvario-App Anbindung"
            Case EnumModul.Immo : strModulName = "Immo-Handwerkerportal-Schnittstelle"
            Case EnumModul.TelBuchCD : strModulName = "Telefonbuch-CD Anbindung"
            Case EnumModul.TomTomWebfleet : strModulName = "Tom Tom Webfleet Anbindung"
            Case EnumModul.DiTime : strModulName = "DiTime Anbindung"
            Case EnumModul.AusschreibenDE : strModulName = "Ausschreiben.de"
            Case EnumModul.WinAusbau : strModulName = "WinAusbau-Erweiterungen"
            Case EnumModul.Rapport : strModulName = "Rapport-Erfassung"
            Case EnumModul.LANNOVEL : strModulName = "LANNOVEL-Schnittstelle"
            Case EnumModul.LeistungenDach : strModulName = "Leistungen Dach"
            Case EnumModul.WinOpos : strModulName = "WinOP"
            Case EnumModul.Budgetplanung : strModulName = "Budget-Planung"
            Case EnumModul.DATEV : strModulName = "DATEV-Schnittstelle"

            Case EnumModul.WinArchiv : strModulName = "WinArchiv"
            Case EnumModul.WinJournal : strModulName = "OneNoteAddIn"
            Case EnumModul.WinPlaner : strModulName = "WinPlaner"
            Case EnumModul.ProjektStundenNachweis : strModulName = "Projekt-Stundennachweis"
            Case EnumModul.WinMemo : strModulName = "WinMemo"
            Case EnumModul.WordMakro : strModulName = "WordAddIn"
            Case EnumModul.WinTelefonie : strModulName = "WinTelefonie"
            Case EnumModul.WinZeit : strModulName = "WinZeit"
            Case EnumModul.WinFotoPlus : strModulName = "WinFoto+"
            Case EnumModul.WinControl : strModulName = "WinControl"
            Case EnumModul.WinBZP : strModulName = "WinBZP"
            Case EnumModul.WinMail : strModulName = "WinMail"
            Case EnumModul.WinBarcode : strModulName = "WinBarcode"
            Case EnumModul.WinTelefoniePlus : strModulName = "WinTelefonie+"
            Case EnumModul.WinArchivDMS : strModulName = "WinArchivDMS"
        End Select

        Return strModulName
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetProgramFileName(ByVal penuModul As EnumModul) As String
        Dim strFolder As String = ""
        Dim strProgramFileName As String = ""

        ' Only the listed members have a program file. Every other member, Unbekannt included,
        ' reaches Case Else and raises ArgumentException, whose message uses GetModulName and so
        ' shows empty quotes for members without a display name.
        Select Case penuModul
            Case EnumModul.VelveLor : strProgramFileName = "Velvelor.exe"
            Case EnumModul.WinBZP : strProgramFileName = "WinBZP.exe"
            Case EnumModul.WinPlaner : strProgramFileName = "WinPlaner.exe"
            Case EnumModul.WinArchiv : strProgramFileName = "WinArchiv.exe"
            Case EnumModul.WinOpos : strProgramFileName = "op.exe"
            Case EnumModul.WinJournal : strProgramFileName = "VelvelorJournal.exe"
            Case EnumModul.WinMemo : strProgramFileName = "WinMemo.exe"
            Case EnumModul.WordMakro : strProgramFileName = "CopyMacro.exe"
            Case EnumModul.WinTelefonie : strProgramFileName = "WinTelefonie.exe"
            Case EnumModul.WinFotoPlus : strProgramFileName = "WinFotoKomfortPlus.exe"
            Case EnumModul.WinControl : strProgramFileName = "Geräteverwaltung.exe"
            ' This Case has an empty body, so this member neither throws nor gets a file name; the
            ' method returns the empty string it started with.
            Case EnumModul.WinMail
            Case EnumModul.WinBarcode : strProgramFileName = "WinBarcode.exe"
            Case EnumModul.WinTelefoniePlus : strProgramFileName = "WinTelefoniePlus.exe"
            Case EnumModul.WinArchivDMS : strProgramFileName = "WinArchivDMS.exe"
            Case Else
                Throw New ArgumentException("Fehler: ungültige Modul-Angabe: '" & GetModulName(penuModul) & "' In Modul.GetProgramFileName()")
        End Select

        Return strProgramFileName
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetProgramFolder(ByVal penuModul As EnumModul) As String
        Dim strFolder As String = ""
        Dim strProgramFileName As String = ""

        ' Unlike GetProgramFileName there is no Case Else, so unlisted members and the Case with
        ' an empty body return an empty string instead of throwing. Several members map to the
        ' same folder name, so a folder does not identify a module on its own.
        Select Case penuModul
            Case EnumModul.VelveLor : strFolder = "Velvelor"
            Case EnumModul.WinBZP : strFolder = "WinBZP"
            Case EnumModul.WinPlaner : strFolder = "WinPlaner"
            Case EnumModul.WinArchiv : strFolder = "WinArchiv"
            Case EnumModul.WinOpos : strFolder = "Velvelor"
            Case EnumModul.WinJournal : strFolder = "Velvelor"
            Case EnumModul.WinMemo : strFolder = "Velvelor"
            Case EnumModul.WordMakro : strFolder = "Velvelor"
            Case EnumModul.WinTelefonie : strFolder = "Velvelor"
            Case EnumModul.WinFotoPlus : strFolder = "Velvelor"
            Case EnumModul.WinControl : strFolder = "WinControl"
            Case EnumModul.WinMail
            Case EnumModul.WinBarcode : strFolder = "WinBarcode"
            Case EnumModul.WinTelefoniePlus : strFolder = "WinTelefoniePlus"
            Case EnumModul.WinArchivDMS : strFolder = "WinArchivDMS"
        End Select

        Return strFolder
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetProgramKey(ByVal penuModul As EnumModul) As String
        Dim strRegKey As String = ""

        ' Listed members return their key name immediately, while the Case with an empty body and
        ' every unlisted member fall through to the empty string at the end. This list includes a
        ' member that GetProgramFileName does not list, so such a module has a registry key name
        ' although asking for its program file throws.
        Select Case penuModul
            Case EnumModul.VelveLor : Return "Velvelor"
            Case EnumModul.WinTelefonie : Return "WinTelefonie"
            Case EnumModul.WinOpos : Return "OP"
            Case EnumModul.WinPlaner : Return "WinPlaner"
            Case EnumModul.WinArchiv : Return "WinArchiv"
            Case EnumModul.WinJournal : Return "VelvelorJournal"
            Case EnumModul.WordMakro : Return "WordMacro"
            Case EnumModul.WinMemo : Return "WinMemo"
            Case EnumModul.WinZeit : Return "WinZeit"
            Case EnumModul.WinFotoPlus : Return "WinFoto"
            Case EnumModul.WinBZP : Return "WinBZP"
            Case EnumModul.WinControl : Return "WinControl"
            Case EnumModul.WinMail
            Case EnumModul.WinBarcode : Return "WinBarcode"
            Case EnumModul.WinTelefoniePlus : Return "WinTelefoniePlus"
            Case EnumModul.WinArchivDMS : Return "WinArchivDMS"
        End Select

        Return strRegKey
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetSetupIniFileName(ByVal penuModul As EnumModul) As String
        Dim strSetupIniFileName As String = ""

        ' Uses the same member list and empty-string fallback as GetProgramKey.
        Select Case penuModul
            Case EnumModul.VelveLor : Return "cdSetupVelvelor.ini"
            Case EnumModul.WinTelefonie : Return "cdSetupWinTelefonie.ini"
            Case EnumModul.WinOpos : Return "cdSetupWinOP.ini"
            Case EnumModul.WinPlaner : Return "cdSetupWinPlaner.ini"
            Case EnumModul.WinArchiv : Return "cdSetupWinArchiv.ini"
            Case EnumModul.WinJournal : Return "cdSetupVelvelorJournal.ini"
            Case EnumModul.WordMakro : Return "cdSetupWordMacro.ini"
            Case EnumModul.WinMemo : Return "cdSetupWinMemo.ini"
            Case EnumModul.WinZeit : Return "cdSetupWinZeit.ini"
            Case EnumModul.WinFotoPlus : Return "cdSetupWinFoto.ini"
            Case EnumModul.WinBZP : Return "cdSetupWinBZP.ini"
            Case EnumModul.WinControl : Return "cdSetupWinControl.ini"
            Case EnumModul.WinMail
            Case EnumModul.WinBarcode : Return "cdSetupWinBarcode.ini"
            Case EnumModul.WinTelefoniePlus : Return "cdSetupWinTelefoniePlus.ini"
            Case EnumModul.WinArchivDMS : Return "cdSetupWinArchivDMS.ini"
        End Select

        Return strSetupIniFileName
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetUnterModulEnums() As List(Of EnumModul)
        Dim lstModulEnums As New List(Of EnumModul)

        For Each enuModul As EnumModul In GetModulEnums()
            ' Sub-modules are the members whose number is not a multiple of 100. Unbekannt has to
            ' be removed explicitly because GetIstHauptModul returns False for it and would
            ' otherwise let it through.
            If (GetIstHauptModul(enuModul) = False And enuModul <> EnumModul.Unbekannt) Then
                lstModulEnums.Add(enuModul)
            End If
        Next

        Return lstModulEnums
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetUnterModulNr(ByVal penuModul As EnumModul) As Integer
        ' Returns the last two decimal digits, e.g. 1203 gives 3 and 1200 gives 0.
        Return CInt(penuModul) Mod 100
    End Function

#End Region

End Class


End Namespace
