' Describes the program's modules through a numbering scheme of main module number * 100 +
' sub-module number, with EnumModul naming the defined combinations. Modul holds a raw number and
' maps it to an enum member, and undefined numbers map to Unbekannt. Its read-only properties pass
' that member to shared lookup functions for the display name, executable, program folder,
' registry key name and setup ini file. The shared helpers also split numbers into main and sub
' parts, build members from those parts, and list all members, main modules or sub-modules.
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Reflection

Namespace Common.VB.Classes

#Region "Classes.Modul"
  Public Class Modul

#Region "Member, Enum, Konstante"
    ''' <summary>
    ''' Can hold any integer, including numbers that EnumModul does not define. Only ModulEnum
    ''' filters such numbers.
    ''' </summary>
    Private _ModulNr As Integer

#End Region

#Region "Properties"
    ''' <summary>
    ''' The getter maps an undefined number to Unbekannt, and the setter stores the member's numeric
    ''' value. Every derived property below goes through this mapping.
    ''' </summary>
    Public Property ModulEnum() As EnumModul
      Get
        If [Enum].IsDefined(GetType(EnumModul), ModulNr) Then
          Return CType(ModulNr, EnumModul)
        Else
          Return EnumModul.Unbekannt
        End If
      End Get
      Set(value As EnumModul)
        ModulNr = value
      End Set
    End Property

    ''' <summary>
    ''' Returns an empty string for Unbekannt and for any member that GetModulName does not list.
    ''' </summary>
    Public ReadOnly Property ModulName() As String
      Get
        Return GetModulName(ModulEnum)
      End Get
    End Property

    Public Property ModulNr() As Integer
      Get
        Return _ModulNr
      End Get
      Set(value As Integer)
        _ModulNr = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike the other derived properties, this one throws ArgumentException for modules without
    ''' an executable, which includes Unbekannt and therefore any undefined number.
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

    Public ReadOnly Property RegKeyProgramPath() As String
      Get
        Return GetProgramKey(ModulEnum)
      End Get
    End Property

    Public ReadOnly Property IstHauptModul() As Boolean
      Get
        Return GetIstHauptModul(ModulEnum)
      End Get
    End Property

    Public ReadOnly Property SetupIniFileName() As String
      Get
        Return GetSetupIniFileName(ModulEnum)
      End Get
    End Property
#End Region

#Region "Konstruktor / Operator-Overloads"
    ''' <summary>
    ''' Starts as Unbekannt by way of Clear.
    ''' </summary>
    Public Sub New()
      Clear()
    End Sub

    Public Sub New(penuModul As EnumModul)
      ModulEnum = penuModul
    End Sub

    Public Shared Operator <>(pModul1 As Modul, pModul2 As Modul) As Boolean
      Return Not (pModul1 = pModul2)
    End Operator

    ''' <summary>
    ''' Compares mapped enum members, not raw numbers, so two instances holding different undefined
    ''' numbers are equal because both map to Unbekannt. A Nothing operand throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Operator =(pModul1 As Modul, pModul2 As Modul) As Boolean
      If pModul1.ModulEnum <> pModul2.ModulEnum Then Return False

      Return True
    End Operator

#End Region

#Region "Methoden"
    Public Sub Clear()
      ModulEnum = EnumModul.Unbekannt
    End Sub

    ''' <summary>
    ''' Copies the raw number, so an undefined number is carried over unchanged.
    ''' </summary>
    Public Sub Copy(pSource As Modul)
      ModulNr = pSource.ModulNr
    End Sub

    ''' <summary>
    ''' Keeps the members whose value is a non-zero multiple of 100, in the order Enum.GetValues
    ''' returns them.
    ''' </summary>
    Public Shared Function GetHauptModulEnums() As List(Of EnumModul)
      Dim ls As New List(Of EnumModul)

      For Each einModul As EnumModul In GetModulEnums()
        If GetIstHauptModul(einModul) Then
          ls.Add(einModul)
        End If
      Next

      Return ls
    End Function

    ''' <summary>
    ''' Integer division drops the sub-module part, so a value of 1203 gives 12.
    ''' </summary>
    Public Shared Function GetHauptModulNr(penuModul As EnumModul) As Integer
      Return CInt(penuModul \ 100)
    End Function

    ''' <summary>
    ''' A value is a main module when its remainder by 100 is zero, so 1200 is a main module and
    ''' 1203 is not. Unbekannt is rejected explicitly before that test.
    ''' </summary>
    Public Shared Function GetIstHauptModul(penuModulEnum As EnumModul) As Boolean
      If penuModulEnum = EnumModul.Unbekannt Then Return False

      Dim intModulNr As Integer = CInt(penuModulEnum)
      Return intModulNr Mod 100 = 0
    End Function

    ''' <summary>
    ''' Combines the two parts as main * 100 + sub, so (12, 3) gives 1203, and any undefined result
    ''' becomes Unbekannt. A sub-module number of 100 or more spills into the main part, so (12,
    ''' 150) gives 1350.
    ''' </summary>
    Public Shared Function GetModulEnumByNr(pintHauptModulNr As Integer, pintUnterModulNr As Integer) As EnumModul
      Dim intModulNr As Integer = pintHauptModulNr * 100 + pintUnterModulNr

      If Not [Enum].IsDefined(GetType(EnumModul), intModulNr) Then
        Return EnumModul.Unbekannt
      End If

      Return CType(intModulNr, EnumModul)
    End Function

    ''' <summary>
    ''' Includes every member, Unbekannt among them, sorted by value as Enum.GetValues returns them.
    ''' </summary>
    Public Shared Function GetModulEnums() As List(Of EnumModul)
      Return [Enum].GetValues(GetType(EnumModul)).Cast(Of EnumModul)().ToList()
    End Function

    ''' <summary>
    ''' Gives the display name. Any member not listed here, including Unbekannt, falls through the
    ''' Select and returns an empty string.
    ''' </summary>
    Public Shared Function GetModulName(penuModul As EnumModul) As String
      Dim strExe As String = ""

      Select Case penuModul
        Case EnumModul.VelveLor
          strExe = "VelveLor"
        Case EnumModul.GAEB
          strExe = "GAEB-Schnittstelle"
        Case EnumModul.ProjektHolzliste
          strExe = "Projekt-Holzliste"
        Case EnumModul.VelveLorStandard
          strExe = "Velvelor Standard"
        Case EnumModul.Outlook
          strExe = "Outlook-Anbindung"
        Case EnumModul.Mareon
          strExe = "Mareon-Schnittstelle"
        Case EnumModul.VariantenRechnung
          strExe = "Variantenrechnung"
        Case EnumModul.OeNorm
          strExe = "ÖNorm"
        Case EnumModul.BRZSchnittstelle
          strExe = "BRZ-Schnittstelle"
        Case EnumModul.WinCAD3DImport
          strExe = "WinCAD 3D Datenimport"
        Case EnumModul.GBG
          strExe = "GBG-Schnittstelle"
        Case EnumModul.GoBD
          strExe = "GoBD-Schnittstelle"
        Case EnumModul.Akkordlohn
          strExe = "Akkordlohn für Nachkalkulation"
        Case EnumModul.CaldeCalc
          strExe = "CaldeCalc"
        Case EnumModul.ChefInfoSystem
          strExe = "ChefInfoSystem"
        Case EnumModul.CodexApp
          strExe = "Codex-App Anbindung"
        Case EnumModul.Immo
          strExe = "Immo-Handwerkerportal-Schnittstelle"
        Case EnumModul.TelBuchCD
          strExe = "Telefonbuch-CD Anbindung"
        Case EnumModul.TomTomWebfleet
          strExe = "Tom Tom Webfleet Anbindung"
        Case EnumModul.DiTime
          strExe = "DiTime Anbindung"
        Case EnumModul.AusschreibenDE
          strExe = "Ausschreiben.de"
        Case EnumModul.WinAusbau
          strExe = "WinAusbau-Erweiterungen"
        Case EnumModul.Rapport
          strExe = "Rapport-Erfassung"
        Case EnumModul.LANNOVEL
          strExe = "LANNOVEL-Schnittstelle"
        Case EnumModul.LeistungenDach
          strExe = "Leistungen Dach"
        Case EnumModul.QuickLohn
          strExe = "Quick-Lohn"
        Case EnumModul.Lodas
          strExe = "DATEV LODAS"
        Case EnumModul.LohnUndGehalt
          strExe = "DATEV Lohn und Gehalt"
        Case EnumModul.XRechnung
          strExe = "XRechnung"
        Case EnumModul.SageHRSuiteImportExport
          strExe = "Sage HR Suite Import/Export"
        Case EnumModul.DrohnenAufmass
          strExe = "Drohnen-Aufmaß"
        Case EnumModul.ERechPaket
          strExe = "E-Rechnungspaket"
        Case EnumModul.IDSSchnittstelle
          strExe = "IDS-Schnittstelle"

        Case EnumModul.WinOpos
          strExe = "WinOP"
        Case EnumModul.Budgetplanung
          strExe = "Budget-Planung"
        Case EnumModul.DATEV
          strExe = "DATEV-Schnittstelle"
        Case EnumModul.SIMBA
          strExe = "SIMBA-Schnittstelle"
        Case EnumModul.ProfiBuchen
          strExe = "ProfiBuchen"
        Case EnumModul.Pelsaria
          strExe = "Pelsaria-Schnittstelle"
        Case EnumModul.Rechnungspruefung
          strExe = "Profi Rechnungsprüfung"

        Case EnumModul.WinArchiv
          strExe = "WinArchiv"
        Case EnumModul.WinJournal
          strExe = "OneNoteAddIn"

        Case EnumModul.WinPlaner
          strExe = "WinPlaner"
        Case EnumModul.ProjektStundenNachweis
          strExe = "Projekt-Stundennachweis"

        Case EnumModul.WinMemo
          strExe = "WinMemo"
        Case EnumModul.WordMakro
          strExe = "WordAddIn"

        Case EnumModul.WinTelefonie
          strExe = "WinTelefonie"

        Case EnumModul.WinZeit
          strExe = "WinZeit"

        Case EnumModul.WinFotoPlus
          strExe = "WinFoto+"

        Case EnumModul.WinControl
          strExe = "WinControl"

        Case EnumModul.WinBZP
          strExe = "WinBZP"

        Case EnumModul.WinMail
          strExe = "WinMail"
        Case EnumModul.WinMailPro
          strExe = "WinMail Pro"

        Case EnumModul.WinBarcode
          strExe = "WinBarcode"

        Case EnumModul.WinTelefoniePlus
          strExe = "WinTelefonie+"

        Case EnumModul.WinArchivDMS
          strExe = "WinArchivDMS"

        Case EnumModul.WinGALLENEX
          strExe = "WinGALLENEX"
      End Select

      Return strExe
    End Function

    ''' <summary>
    ''' Only the modules listed here have an executable, and every other member throws with its
    ''' display name in the message. WinMail has a Case with no statement, so it returns an empty
    ''' string instead of throwing.
    ''' </summary>
    Public Shared Function GetProgramFileName(penuModul As EnumModul) As String
      Dim pstrModul As String = ""
      Dim pstrExe As String = ""

      Select Case penuModul
        Case EnumModul.VelveLor : pstrExe = "Velvelor.exe"
        Case EnumModul.WinBZP : pstrExe = "WinBZP.exe"
        Case EnumModul.WinPlaner : pstrExe = "WinPlaner.exe"
        Case EnumModul.WinArchiv : pstrExe = "WinArchiv.exe"
        Case EnumModul.WinOpos : pstrExe = "op.exe"

        Case EnumModul.WinJournal : pstrExe = "VelvelorJournal.exe"
        Case EnumModul.WinMemo : pstrExe = "WinMemo.exe"
        Case EnumModul.WordMakro : pstrExe = "CopyMacro.exe"
        Case EnumModul.WinTelefonie : pstrExe = "WinTelefonie.exe"
        Case EnumModul.WinFotoPlus : pstrExe = "WinFotoKomfortPlus.exe"

        Case EnumModul.WinControl : pstrExe = "Geräteverwaltung.exe"

        ' Visual Basic Case blocks do not fall through, so this empty Case selects nothing and
        ' leaves the result empty.
        Case EnumModul.WinMail
        Case EnumModul.WinBarcode : pstrExe = "WinBarcode.exe"
        Case EnumModul.WinTelefoniePlus : pstrExe = "WinTelefoniePlus.exe"

        Case EnumModul.WinArchivDMS : pstrExe = "WinArchivDMS.exe"

        Case EnumModul.WinGALLENEX : pstrExe = "WinGALLENEX.exe"

        Case Else
          Throw New ArgumentException("Fehler: ungültige Modul-Angabe: '" & GetModulName(penuModul) & "' In Modul.GetProgramFileName()")
      End Select
      pstrModul = pstrExe
      Return pstrModul
    End Function

    ''' <summary>
    ''' Several add-ons share the Velvelor folder with the main program. Unlisted modules return an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetProgramFolder(penuModul As EnumModul) As String
      Dim pstrModul As String = ""
      Dim strModul As String = ""

      ' Modules that run from the main folder map to "Velvelor". WinMail and every member not
      ' listed get an empty string.
      Select Case penuModul
        Case EnumModul.VelveLor : strModul = "Velvelor"
        Case EnumModul.WinBZP : strModul = "WinBZP"
        Case EnumModul.WinPlaner : strModul = "WinPlaner"
        Case EnumModul.WinArchiv : strModul = "WinArchiv"
        Case EnumModul.WinOpos : strModul = "Velvelor"

        Case EnumModul.WinJournal : strModul = "Velvelor"
        Case EnumModul.WinMemo : strModul = "Velvelor"
        Case EnumModul.WordMakro : strModul = "Velvelor"
        Case EnumModul.WinTelefonie : strModul = "Velvelor"
        Case EnumModul.WinFotoPlus : strModul = "Velvelor"

        Case EnumModul.WinControl : strModul = "WinControl"

        Case EnumModul.WinMail
        Case EnumModul.WinBarcode : strModul = "WinBarcode"
        Case EnumModul.WinTelefoniePlus : strModul = "WinTelefoniePlus"
        Case EnumModul.WinArchivDMS : strModul = "WinArchivDMS"
        Case EnumModul.WinGALLENEX : strModul = "WinGALLENEX"
      End Select
      pstrModul = strModul
      Return pstrModul
    End Function

    ''' <summary>
    ''' Gives the name behind RegKeyProgramPath. WinZeit has a key and a setup ini here but no
    ''' executable or folder, so its ProgramFileName throws. WinMail and unlisted members return an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetProgramKey(penuModul As EnumModul) As String
      Dim pstrModul As String = ""

      Select Case penuModul
        Case EnumModul.VelveLor : pstrModul = "Velvelor"
        Case EnumModul.WinTelefonie : pstrModul = "WinTelefonie"
        Case EnumModul.WinOpos : pstrModul = "OP" ' Modul für Programm-/Velvelor-Pfad und Setup-ini

        Case EnumModul.WinPlaner : pstrModul = "WinPlaner"
        Case EnumModul.WinArchiv : pstrModul = "WinArchiv"

        Case EnumModul.WinJournal : pstrModul = "VelvelorJournal"
        Case EnumModul.WordMakro : pstrModul = "WordMacro"
        Case EnumModul.WinMemo : pstrModul = "WinMemo"

        Case EnumModul.WinZeit : pstrModul = "WinZeit"

        Case EnumModul.WinFotoPlus : pstrModul = "WinFoto"

        Case EnumModul.WinBZP : pstrModul = "WinBZP"

        Case EnumModul.WinControl : pstrModul = "WinControl"

        Case EnumModul.WinMail
        Case EnumModul.WinBarcode : pstrModul = "WinBarcode"
        Case EnumModul.WinTelefoniePlus : pstrModul = "WinTelefoniePlus"
        Case EnumModul.WinArchivDMS : pstrModul = "WinArchivDMS"
        Case EnumModul.WinGALLENEX : pstrModul = "WinGALLENEX"

      End Select

      Return pstrModul
    End Function

    ''' <summary>
    ''' Ini names mostly follow the pattern "cdSetup" + registry key name + ".ini", but WinOpos uses
    ''' "WinOP" where its key uses "OP". WinMail and WinArchivDMS have empty Case blocks and
    ''' therefore return an empty string.
    ''' </summary>
    Public Shared Function GetSetupIniFileName(penuModul As EnumModul) As String
      Dim pstrModul As String = ""

      Select Case penuModul
        Case EnumModul.VelveLor : pstrModul = "cdSetupVelvelor.ini"
        Case EnumModul.WinTelefonie : pstrModul = "cdSetupWinTelefonie.ini"
        Case EnumModul.WinOpos : pstrModul = "cdSetupWinOP.ini"

        Case EnumModul.WinPlaner : pstrModul = "cdSetupWinPlaner.ini"
        Case EnumModul.WinArchiv : pstrModul = "cdSetupWinArchiv.ini"

        Case EnumModul.WinJournal : pstrModul = "cdSetupVelvelorJournal.ini"
        Case EnumModul.WordMakro : pstrModul = "cdSetupWordMacro.ini"
        Case EnumModul.WinMemo : pstrModul = "cdSetupWinMemo.ini"

        Case EnumModul.WinZeit : pstrModul = "cdSetupWinZeit.ini"

        Case EnumModul.WinFotoPlus : pstrModul = "cdSetupWinFoto.ini"

        Case EnumModul.WinBZP : pstrModul = "cdSetupWinBZP.ini"

        Case EnumModul.WinControl : pstrModul = "cdSetupWinControl.ini"

        Case EnumModul.WinMail
        Case EnumModul.WinBarcode : pstrModul = "cdSetupWinBarcode.ini"
        Case EnumModul.WinTelefoniePlus : pstrModul = "cdSetupWinTelefoniePlus.ini"
        Case EnumModul.WinArchivDMS
        Case EnumModul.WinGALLENEX : pstrModul = "cdSetupWinGALLENEX.ini"
      End Select

      Return pstrModul
    End Function

    ''' <summary>
    ''' Keeps the members that are neither main modules nor value 0. GetIstHauptModul reports
    ''' Unbekannt as not a main module, so Unbekannt is left out here only if its value is 0.
    ''' </summary>
    Public Shared Function GetUnterModulEnums() As List(Of EnumModul)
      Dim ls As New List(Of EnumModul)

      For Each einModul As EnumModul In GetModulEnums()
        If Not GetIstHauptModul(einModul) And einModul <> 0 Then
          ls.Add(einModul)
        End If
      Next

      Return ls
    End Function

    ''' <summary>
    ''' Keeps the remainder by 100, so a value of 1203 gives 3 and a main module gives 0.
    ''' </summary>
    Public Shared Function GetUnterModulNr(penuModul As EnumModul) As Integer
      Return CInt(penuModul Mod 100)
    End Function

#End Region

  End Class
#End Region

End Namespace
