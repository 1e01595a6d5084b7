' Represents a program module by one integer, ModulNr, whose value encodes a main module and a
' sub-module as main * 100 + sub. ModulEnum is the checked view of that number: a number not
' defined in EnumModul reads back as Unbekannt, and each derived property passes ModulEnum to the
' matching shared lookup. The shared functions also work without an instance: they split or build
' numbers, list main and sub-modules, and map a module to its display name and install strings
' through Select Case tables. Modules without an entry get an empty string, except that
' GetProgramFileName throws in DEBUG builds.
Namespace Common.VB.Classes
Public Class Modul

#Region "Properties"

    ''' <summary>
    ''' True only for a defined module other than Unbekannt whose number is a multiple of 100, e.g.
    ''' 300 but not 301. An undefined ModulNr reads as Unbekannt and so gives False.
    ''' </summary>
    Public ReadOnly Property IstHauptModul() As Boolean
        Get
            Return GetIstHauptModul(ModulEnum)
        End Get
    End Property

    ''' <summary>
    ''' Raw backing number. It can hold values not defined in EnumModul, because ModulNr and Copy
    ''' store any integer without checking it.
    ''' </summary>
    Private _ModulNr As Integer

    ''' <summary>
    ''' Reading checks ModulNr against EnumModul and falls back to Unbekannt, so callers never get
    ''' an undefined enum value. Writing stores the enum's number unchanged.
    ''' </summary>
    Public Property ModulEnum() As EnumModul
        Get
            If System.Enum.IsDefined(GetType(EnumModul), ModulNr) Then
                Return ModulNr
            End If
            Return EnumModul.Unbekannt
        End Get
        Set(ByVal value As EnumModul)
            ModulNr = value
        End Set
    End Property

    ''' <summary>
    ''' Empty for Unbekannt or any undefined ModulNr, because those read as Unbekannt and
    ''' GetModulName has no entry for it.
    ''' </summary>
    Public ReadOnly Property ModulName() As String
        Get
            Return GetModulName(ModulEnum)
        End Get
    End Property

    ''' <summary>
    ''' Unchecked access to the stored number. Use ModulEnum when the value must be a defined
    ''' module.
    ''' </summary>
    Public Property ModulNr() As Integer
        Get
            Return _ModulNr
        End Get
        Set(ByVal value As Integer)
            _ModulNr = value
        End Set
    End Property


    ''' <summary>
    ''' In DEBUG builds this throws ArgumentException for any module without a file-name entry,
    ''' including Unbekannt and WinZeit. Release builds return an empty string instead.
    ''' </summary>
    Public ReadOnly Property ProgramFileName() As String
        Get
            Return GetProgramFileName(ModulEnum)
        End Get
    End Property

    Public ReadOnly Property ProgramFolder() As String
        Get
            Return GetProgramFolder(ModulEnum)
        End Get
    End Property

    ''' <summary>
    ''' Empty for modules without an entry in GetProgramKey, such as WinMail or Unbekannt.
    ''' </summary>
    Public ReadOnly Property RegKeyProgramPath() As String
        Get
            Return GetProgramKey(ModulEnum)
        End Get
    End Property

    Public ReadOnly Property SetupIniFileName() As String
        Get
            Return GetSetupIniFileName(ModulEnum)
        End Get
    End Property

#End Region

#Region "Construktor"

    ''' <summary>
    ''' Sets the starting state through Clear, the same state a later Clear call restores.
    ''' </summary>
    Public Sub New()
        ' Default er jeglichen Konstruktor der Klasse muss hier erscheinen
        ' Andernfalls sind weite nicht standard Konstruktoren nicht nutzbar

        Clear()

    End Sub

    ''' <summary>
    ''' An undefined penuModul is stored as given. ModulEnum then reads it as Unbekannt.
    ''' </summary>
    Public Sub New(ByVal penuModul As EnumModul)
        ' Konstruktor: Set ModulNr
        ModulEnum = penuModul
    End Sub


#End Region

#Region "Operatoren"

    ''' <summary>
    ''' Defined as the negation of =, so it follows the same comparison rule and likewise needs both
    ''' operands to be non-Nothing.
    ''' </summary>
    Public Shared Operator <>(pModul1 As Modul, pModul2 As Modul) As Boolean
        Return Not pModul1 = pModul2
    End Operator

    ''' <summary>
    ''' Compares ModulEnum, not ModulNr. If 9998 and 9999 are both undefined, two modules holding
    ''' them compare equal because both read as Unbekannt. Neither operand may be Nothing, since the
    ''' member access then throws NullReferenceException.
    ''' </summary>
    Public Shared Operator =(pModul1 As Modul, pModul2 As Modul) As Boolean

        If Not pModul1.ModulEnum = pModul2.ModulEnum Then Return False
        Return True

    End Operator

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Resets to Unbekannt. The parameterless constructor relies on this for its starting state.
    ''' </summary>
    Public Sub Clear()

        ModulEnum = EnumModul.Unbekannt

    End Sub

    ''' <summary>
    ''' Copies the raw ModulNr, so an undefined number is carried over as it is rather than turned
    ''' into Unbekannt. pSource must not be Nothing.
    ''' </summary>
    Public Sub Copy(pSource As Modul)
        ModulNr = pSource.ModulNr
    End Sub

#End Region

#Region "Shared Methoden"

    ''' <summary>
    ''' Filters GetModulEnums through GetIstHauptModul and keeps the order GetModulEnums gives. The
    ''' function name also serves as the result variable, and the function returns at the end of the
    ''' loop.
    ''' </summary>
    Public Shared Function GetHauptModulEnums() As List(Of EnumModul)

        GetHauptModulEnums = New List(Of EnumModul)

        For Each lenuModulEnum As EnumModul In GetModulEnums()
            If Modul.GetIstHauptModul(lenuModulEnum) Then
                GetHauptModulEnums.Add(lenuModulEnum)
            End If
        Next

    End Function

    ''' <summary>
    ''' Integer division drops the sub-module part, so 1203 gives 12. It works on any number,
    ''' whether EnumModul defines it or not.
    ''' </summary>
    Public Shared Function GetHauptModulNr(ByVal penuModul As EnumModul) As Integer
        GetHauptModulNr = penuModul \ 100
    End Function

    ''' <summary>
    ''' Unbekannt is excluded first, so it never counts as a main module even if its number were a
    ''' multiple of 100.
    ''' </summary>
    Public Shared Function GetIstHauptModul(ByVal penuModulEnum As EnumModul) As Boolean
        If penuModulEnum = EnumModul.Unbekannt Then Return False
        Return (penuModulEnum Mod 100) = 0
    End Function

    ''' <summary>
    ''' Builds main * 100 + sub and accepts the result only if EnumModul defines it. Main 12 with
    ''' sub 3 gives 1203. A sub number of 100 or more spills into the main part: (1, 150) gives 250,
    ''' which reads as main 2, sub 50.
    ''' </summary>
    Public Shared Function GetModulEnumByNr(ByVal pintHauptModulNr As Integer, ByVal pintUnterModulNr As Integer) As EnumModul
        Dim lintModulNr As Integer

        lintModulNr = pintHauptModulNr * 100 + pintUnterModulNr

        If Not System.Enum.IsDefined(GetType(EnumModul), lintModulNr) Then
            GetModulEnumByNr = EnumModul.Unbekannt
        Else
            GetModulEnumByNr = lintModulNr
        End If

    End Function

    ''' <summary>
    ''' Returns every EnumModul member, Unbekannt included, in the order Enum.GetValues uses, which
    ''' sorts by the values' unsigned magnitude.
    ''' </summary>
    Public Shared Function GetModulEnums() As List(Of EnumModul)
        Return System.Enum.GetValues(GetType(EnumModul)).Cast(Of EnumModul).ToList()
    End Function

    ''' <summary>
    ''' Unlisted members, Unbekannt among them, match no case and return the empty string set here.
    ''' GetProgramFileName puts this name into its error text, so that text can show an empty name.
    ''' </summary>
    Public Shared Function GetModulName(ByVal penuModul As EnumModul) As String

        GetModulName = ""

        Select Case penuModul
            Case EnumModul.VelveLor : GetModulName = "VelveLor"
            Case EnumModul.GAEB : GetModulName = "GAEB-Schnittstelle"
            Case EnumModul.ProjektHolzliste : GetModulName = "Projekt-Holzliste"
            Case EnumModul.VelveLorStandard : GetModulName = "Velvelor Standard"
            Case EnumModul.Outlook : GetModulName = "Outlook-Anbindung"
            Case EnumModul.Mareon : GetModulName = "Mareon-Schnittstelle"
            Case EnumModul.VariantenRechnung : GetModulName = "Variantenrechnung"
            Case EnumModul.OeNorm : GetModulName = "ÖNorm"
            Case EnumModul.BRZSchnittstelle : GetModulName = "BRZ-Schnittstelle"
            Case EnumModul.WinCAD3DImport : GetModulName = "WinCAD 3D Datenimport"
            Case EnumModul.GBG : GetModulName = "GBG-Schnittstelle"
            Case EnumModul.GoBD : GetModulName = "GoBD-Schnittstelle"
            Case EnumModul.Akkordlohn : GetModulName = "Akkordlohn für Nachkalkulation"
            Case EnumModul.CaldeCalc : GetModulName = "CaldeCalc"
            Case EnumModul.ChefInfoSystem : GetModulName = "ChefInfoSystem"
            Case EnumModul.CodexApp : GetModulName = "Codex-App Anbindung"
            Case EnumModul.Immo : GetModulName = "Immo-Handwerkerportal-Schnittstelle"
            Case EnumModul.TelBuchCD : GetModulName = "Telefonbuch-CD Anbindung"
            Case EnumModul.TomTomWebfleet : GetModulName = "Tom Tom Webfleet Anbindung"
            Case EnumModul.DiTime : GetModulName = "DiTime Anbindung"
            Case EnumModul.AusschreibenDE : GetModulName = "Ausschreiben.de"
            Case EnumModul.WinAusbau : GetModulName = "WinAusbau-Erweiterungen"
            Case EnumModul.Rapport : GetModulName = "Rapport-Erfassung"
            Case EnumModul.LANNOVEL : GetModulName = "LANNOVEL-Schnittstelle"
            Case EnumModul.LeistungenDach : GetModulName = "Leistungen Dach"
            Case EnumModul.QuickLohn : GetModulName = "Quick-Lohn"
            Case EnumModul.Lodas : GetModulName = "DATEV LODAS"
            Case EnumModul.LohnUndGehalt : GetModulName = "DATEV Lohn und Gehalt"
            Case EnumModul.XRechnung : GetModulName = "XRechnung"
            Case EnumModul.SageHRSuiteImportExport : GetModulName = "Sage HR Suite Import/Export"
            Case EnumModul.DrohnenAufmass : GetModulName = "Drohnen-Aufmaß"
            Case EnumModul.ERechPaket : GetModulName = "E-Rechnungspaket"
            Case EnumModul.IDSSchnittstelle : GetModulName = "IDS-Schnittstelle"

                'LTCF 2020 Modulnamen korrigiert.
            Case EnumModul.WinOpos : GetModulName = "WinOP"
            Case EnumModul.Budgetplanung : GetModulName = "Budget-Planung"
            Case EnumModul.DATEV : GetModulName = "DATEV-Schnittstelle"
            Case EnumModul.SIMBA : GetModulName = "SIMBA-Schnittstelle"
            Case EnumModul.ProfiBuchen : GetModulName = "ProfiBuchen"
            Case EnumModul.Pelsaria : GetModulName = "Pelsaria-Schnittstelle"
            Case EnumModul.Rechnungspruefung : GetModulName = "Profi Rechnungsprüfung"
            Case EnumModul.WinArchiv : GetModulName = "WinArchiv"
            Case EnumModul.WinJournal : GetModulName = "OneNoteAddIn"
            Case EnumModul.WinPlaner : GetModulName = "WinPlaner"
            Case EnumModul.ProjektStundenNachweis : GetModulName = "Projekt-Stundennachweis"
            Case EnumModul.WinMemo : GetModulName = "WinMemo"
            Case EnumModul.WordMakro : GetModulName = "WordAddIn"
            Case EnumModul.WinTelefonie : GetModulName = "WinTelefonie"
            Case EnumModul.WinZeit : GetModulName = "WinZeit"
            Case EnumModul.WinFotoPlus : GetModulName = "WinFoto+"
            Case EnumModul.WinControl : GetModulName = "WinControl"
            Case EnumModul.WinBZP : GetModulName = "WinBZP"
            Case EnumModul.WinMail : GetModulName = "WinMail"
            Case EnumModul.WinMailPro : GetModulName = "WinMail Pro"
            Case EnumModul.WinBarcode : GetModulName = "WinBarcode"
            Case EnumModul.WinTelefoniePlus : GetModulName = "WinTelefonie+"
            Case EnumModul.WinArchivDMS : GetModulName = "WinArchivDMS"
                'ModulEnum: WinGALLENEX hinzugefügt
            Case EnumModul.WinGALLENEX : GetModulName = "WinGALLENEX"
        End Select

    End Function

    ''' <summary>
    ''' Lists only modules that have their own executable, and the file name need not match the
    ''' module name: WinOpos maps to op.exe and WinControl to Geräteverwaltung.exe.
    ''' </summary>
    Public Shared Function GetProgramFileName(ByVal penuModul As EnumModul) As String

        GetProgramFileName = ""

        Dim lstrProgramFileName As String = ""

        Select Case penuModul
            Case EnumModul.VelveLor : lstrProgramFileName = "Velvelor.exe"
            Case EnumModul.WinBZP : lstrProgramFileName = "WinBZP.exe"
            Case EnumModul.WinPlaner : lstrProgramFileName = "WinPlaner.exe"
            Case EnumModul.WinArchiv : lstrProgramFileName = "WinArchiv.exe"
            Case EnumModul.WinOpos : lstrProgramFileName = "op.exe"
            Case EnumModul.WinJournal : lstrProgramFileName = "VelvelorJournal.exe"
            Case EnumModul.WinMemo : lstrProgramFileName = "WinMemo.exe"
            Case EnumModul.WordMakro : lstrProgramFileName = "CopyMacro.exe"
            Case EnumModul.WinTelefonie : lstrProgramFileName = "WinTelefonie.exe"
            Case EnumModul.WinFotoPlus : lstrProgramFileName = "WinFotoKomfortPlus.exe"
            Case EnumModul.WinControl : lstrProgramFileName = "Geräteverwaltung.exe"
            Case EnumModul.WinBarcode : lstrProgramFileName = "WinBarcode.exe"
            Case EnumModul.WinTelefoniePlus : lstrProgramFileName = "WinTelefoniePlus.exe"
                'ModulEnum: WinArchivDMS hinzugefügt
            Case EnumModul.WinArchivDMS : lstrProgramFileName = "WinArchivDMS.exe"
                'ModulEnum: WinGALLENEX hinzugefügt
            Case EnumModul.WinGALLENEX : lstrProgramFileName = "WinGALLENEX.exe"
            ' This case is empty, so WinMail keeps the empty file name and never reaches the
            ' DEBUG-only Case Else below.
            Case EnumModul.WinMail
#If DEBUG Then
            ' Compiled only when DEBUG is defined. In release builds, unlisted members leave
            ' lstrProgramFileName empty instead of throwing.
            Case Else
                Throw New ArgumentException("Fehler: ungültige Modul-Angabe: '" & GetModulName(penuModul) & "' In " & "Modul.GetProgramFileName()")
#End If
        End Select

        GetProgramFileName = lstrProgramFileName

    End Function

    ''' <summary>
    ''' Several modules share the Velvelor folder: WinOpos, WinJournal, WinMemo, WordMakro,
    ''' WinTelefonie and WinFotoPlus. There is no Case Else, so WinMail and any unlisted member,
    ''' including Unbekannt, give an empty string in every build.
    ''' </summary>
    Public Shared Function GetProgramFolder(ByVal penuModul As EnumModul) As String

        GetProgramFolder = ""

        Dim lstrProgramFolder As String = ""

        Select Case penuModul
            Case EnumModul.VelveLor : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinBZP : lstrProgramFolder = "WinBZP"
            Case EnumModul.WinPlaner : lstrProgramFolder = "WinPlaner"
            Case EnumModul.WinArchiv : lstrProgramFolder = "WinArchiv"
            Case EnumModul.WinOpos : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinJournal : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinMemo : lstrProgramFolder = "Velvelor"
            Case EnumModul.WordMakro : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinTelefonie : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinFotoPlus : lstrProgramFolder = "Velvelor"
            Case EnumModul.WinControl : lstrProgramFolder = "WinControl"
            Case EnumModul.WinBarcode : lstrProgramFolder = "WinBarcode"
            Case EnumModul.WinTelefoniePlus : lstrProgramFolder = "WinTelefoniePlus"
                'ModulEnum: WinArchivDMS hinzugefügt
            Case EnumModul.WinArchivDMS : lstrProgramFolder = "WinArchivDMS"
                'ModulEnum: WinGALLENEX hinzugefügt
            Case EnumModul.WinGALLENEX : lstrProgramFolder = "WinGALLENEX"
            Case EnumModul.WinMail
        End Select

        GetProgramFolder = lstrProgramFolder

    End Function

    ''' <summary>
    ''' Names need not match the folder or file name: WinOpos gives OP here, Velvelor as its folder
    ''' and op.exe as its file. WinZeit has an entry here and in GetSetupIniFileName but none in
    ''' GetProgramFileName or GetProgramFolder. Unlisted members give an empty string.
    ''' </summary>
    Public Shared Function GetProgramKey(ByVal penuModul As EnumModul) As String

        GetProgramKey = ""

        Dim lstrProgramName As String = ""

        Select Case penuModul
            Case EnumModul.VelveLor : lstrProgramName = "Velvelor"
            Case EnumModul.WinTelefonie : lstrProgramName = "WinTelefonie"
            Case EnumModul.WinOpos : lstrProgramName = "OP"
            Case EnumModul.WinPlaner : lstrProgramName = "WinPlaner"
            Case EnumModul.WinArchiv : lstrProgramName = "WinArchiv"
            Case EnumModul.WinJournal : lstrProgramName = "VelvelorJournal"
            Case EnumModul.WordMakro : lstrProgramName = "WordMacro"
            Case EnumModul.WinMemo : lstrProgramName = "WinMemo"
            Case EnumModul.WinZeit : lstrProgramName = "WinZeit"
            Case EnumModul.WinFotoPlus : lstrProgramName = "WinFoto"
            Case EnumModul.WinBZP : lstrProgramName = "WinBZP"
            Case EnumModul.WinControl : lstrProgramName = "WinControl"
            Case EnumModul.WinBarcode : lstrProgramName = "WinBarcode"
            Case EnumModul.WinTelefoniePlus : lstrProgramName = "WinTelefoniePlus"
                'ModulEnum: WinArchivDMS hinzugefügt
            Case EnumModul.WinArchivDMS : lstrProgramName = "WinArchivDMS"
                'ModulEnum: WinGALLENEX hinzugefügt
            Case EnumModul.WinGALLENEX : lstrProgramName = "WinGALLENEX"
            Case EnumModul.WinMail
        End Select

        GetProgramKey = lstrProgramName

    End Function

    ''' <summary>
    ''' Each name is listed separately rather than built from the key, because some differ from it:
    ''' WinOpos maps to cdSetupWinOP.ini and WinFotoPlus to cdSetupWinFoto.ini. WinMail,
    ''' WinArchivDMS and unlisted members return an empty string.
    ''' </summary>
    Public Shared Function GetSetupIniFileName(ByVal penuModul As EnumModul) As String

        GetSetupIniFileName = ""

        Dim lstrSetupIniFileName As String = ""

        Select Case penuModul
            Case EnumModul.VelveLor : lstrSetupIniFileName = "cdSetupVelvelor.ini"
            Case EnumModul.WinTelefonie : lstrSetupIniFileName = "cdSetupWinTelefonie.ini"
            Case EnumModul.WinOpos : lstrSetupIniFileName = "cdSetupWinOP.ini"
            Case EnumModul.WinPlaner : lstrSetupIniFileName = "cdSetupWinPlaner.ini"
            Case EnumModul.WinArchiv : lstrSetupIniFileName = "cdSetupWinArchiv.ini"
            Case EnumModul.WinJournal : lstrSetupIniFileName = "cdSetupVelvelorJournal.ini"
            Case EnumModul.WordMakro : lstrSetupIniFileName = "cdSetupWordMacro.ini"
            Case EnumModul.WinMemo : lstrSetupIniFileName = "cdSetupWinMemo.ini"
            Case EnumModul.WinZeit : lstrSetupIniFileName = "cdSetupWinZeit.ini"
            Case EnumModul.WinFotoPlus : lstrSetupIniFileName = "cdSetupWinFoto.ini"
            Case EnumModul.WinBZP : lstrSetupIniFileName = "cdSetupWinBZP.ini"
            Case EnumModul.WinControl : lstrSetupIniFileName = "cdSetupWinControl.ini"
                'Programm WinBarcode hinzufügen
            Case EnumModul.WinBarcode : lstrSetupIniFileName = "cdSetupWinBarcode.ini"
                'Neues Programm WinTelefoniePlus hinzufügen
            Case EnumModul.WinTelefoniePlus : lstrSetupIniFileName = "cdSetupWinTelefoniePlus.ini"
                'ModulEnum: WinGALLENEX hinzugefügt
            Case EnumModul.WinGALLENEX : lstrSetupIniFileName = "cdSetupWinGALLENEX.ini"
            Case EnumModul.WinMail
            Case EnumModul.WinArchivDMS
        End Select

        GetSetupIniFileName = lstrSetupIniFileName

    End Function

    ''' <summary>
    ''' Keeps members that are not main modules and whose numeric value is non-zero.
    ''' GetIstHauptModul returns False for Unbekannt, so Unbekannt is kept here whenever its value
    ''' is non-zero.
    ''' </summary>
    Public Shared Function GetUnterModulEnums() As List(Of EnumModul)

        GetUnterModulEnums = New List(Of EnumModul)

        For Each lenuModulEnum As EnumModul In GetModulEnums()
            ' CBool turns the value 0 into False, which leaves out a member numbered 0. And
            ' evaluates both sides, but with two Boolean operands the result matches AndAlso.
            If Not Modul.GetIstHauptModul(lenuModulEnum) And CBool(lenuModulEnum) Then
                GetUnterModulEnums.Add(lenuModulEnum)
            End If
        Next

    End Function

    ''' <summary>
    ''' Mod keeps the last two decimal digits, so 1203 gives 3 and every main module gives 0.
    ''' </summary>
    Public Shared Function GetUnterModulNr(ByVal penuModul As EnumModul) As Integer
        GetUnterModulNr = penuModul Mod 100
    End Function

#End Region

End Class
End Namespace
