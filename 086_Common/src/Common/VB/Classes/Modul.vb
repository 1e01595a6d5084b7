' Represents a product module by one integer number and derives from it, through EnumModul, the
' module's display name, program file, program folder, program key and setup INI file name. The
' number encodes two levels: the hundreds part is the main module and the last two digits are the
' sub-module, so main modules are the values that are multiples of 100. Every instance property
' first maps the stored number to EnumModul through ModulEnum, falling back to Unbekannt for
' undefined numbers, and then calls the matching shared lookup, so the shared functions also work
' without an instance. The lookup tables cover different subsets of modules and treat unlisted
' ones differently: GetProgramFileName throws, while the others return an empty string.
Imports Common.VB.Enums
Imports Common.VB.Classes.Logging
Imports System.Reflection

Namespace Common.VB.Classes

    Public Class Modul

#Region " Private Member "

        ''' <summary>
        ''' The only state of an instance is this raw module number, kept even when EnumModul
        ''' defines no member for it; ModulEnum and every derived property read it again on each
        ''' access.
        ''' </summary>
        Private _ModulNr As Int32

#End Region

#Region " Enumerationen "
#End Region

#Region " Properties "

        Public ReadOnly Property IstHauptModul As Boolean

            Get
                ' False for Unbekannt and for any stored number EnumModul does not define, since
                ' both read as Unbekannt.
                Return GetIstHauptModul(Me.ModulEnum)
            End Get

        End Property

        ''' <summary>
        ''' The getter returns Unbekannt for any stored number EnumModul does not define, so the
        ''' derived properties never see an undefined value. The setter just stores the enum's
        ''' number, so an undefined enum value set here reads back as Unbekannt while ModulNr keeps
        ''' it.
        ''' </summary>
        Public Property ModulEnum As EnumModul

            Get

                If [Enum].IsDefined(GetType(EnumModul), Me.ModulNr) Then
                    Return CType(Me.ModulNr, EnumModul)
                Else
                    Return EnumModul.Unbekannt
                End If

            End Get

            Set(ByVal value As EnumModul)
                ' Implicit enum-to-Int32 conversion; the value is stored without any check.
                Me.ModulNr = value
            End Set

        End Property

        Public ReadOnly Property ModulName As String
            Get
                ' Empty string for Unbekannt and for undefined numbers, because GetModulName has
                ' no Case for them.
                Return GetModulName(Me.ModulEnum)
            End Get
        End Property

        ''' <summary>
        ''' There is no range check here; an undefined number is stored as given and only turns into
        ''' Unbekannt when read through ModulEnum.
        ''' </summary>
        Public Property ModulNr As Int32

            Get
                Return _ModulNr
            End Get

            Set(ByVal value As Int32)
                _ModulNr = value
            End Set

        End Property

        ''' <summary>
        ''' Throws ArgumentException for every module that GetProgramFileName does not list,
        ''' including a newly constructed Modul, which holds Unbekannt.
        ''' </summary>
        Public ReadOnly Property ProgramFileName As String

            Get
                Return GetProgramFileName(Me.ModulEnum)
            End Get

        End Property

        Public ReadOnly Property ProgramFolder As String

            Get
                Return GetProgramFolder(Me.ModulEnum)
            End Get

        End Property

        Public ReadOnly Property RegKeyProgramPath As String
            Get
                ' Empty string for WinMail, Unbekannt and every module GetProgramKey does not
                ' list.
                Return GetProgramKey(Me.ModulEnum)
            End Get
        End Property

        Public ReadOnly Property SetupIniFileName As String
            Get
                ' Empty string for WinMail, WinArchivDMS and every module GetSetupIniFileName does
                ' not list.
                Return GetSetupIniFileName(Me.ModulEnum)
            End Get
        End Property

#End Region

#Region " Konstruktoren "

        Public Sub New()
            ' Sets the number through Clear, so a new instance holds Unbekannt's number.
            Me.Clear()
        End Sub

        Public Sub New(ByVal penuModul As EnumModul)
            ' Stores the enum's number as it is; the IsDefined check only happens when ModulEnum
            ' is read.
            Me.ModulEnum = penuModul
        End Sub

#End Region

#Region " Operatoren Overriding "

        ''' <summary>
        ''' Compares by ModulEnum, not by ModulNr, so two instances holding different numbers that
        ''' EnumModul does not define are equal, because both read as Unbekannt. Both operands must
        ''' be non-Nothing, since the property access dereferences them.
        ''' </summary>
        Public Shared Operator =(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean
            If pModul1.ModulEnum <> pModul2.ModulEnum Then
                Return False
            Else
                Return True
            End If
        End Operator

        Public Shared Operator <>(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean
            Return Not (pModul1 = pModul2)
        End Operator

#End Region

#Region " Methoden "

        Public Sub Clear()
            ' Resets through ModulEnum, so ModulNr afterwards holds Unbekannt's number.
            Me.ModulEnum = EnumModul.Unbekannt
        End Sub

        Public Sub Copy(ByVal pSource As Modul)
            ' Copies the raw number rather than ModulEnum, so an undefined number carries over
            ' unchanged instead of becoming Unbekannt's; pSource must not be Nothing.
            Me.ModulNr = pSource.ModulNr
        End Sub

        ''' <summary>
        ''' Filters every EnumModul value through GetIstHauptModul, keeping the value order of
        ''' GetModulEnums; Unbekannt is dropped by that test.
        ''' </summary>
        Public Shared Function GetHauptModulEnums() As List(Of EnumModul)
            Dim retList As List(Of EnumModul) = New List(Of EnumModul)

            For Each pEnumModul As EnumModul In GetModulEnums()

                If GetIstHauptModul(pEnumModul) Then
                    retList.Add(pEnumModul)
                End If

            Next

            Return retList
        End Function

        Public Shared Function GetHauptModulNr(ByVal penuModul As EnumModul) As Int32
            'Wenn es sich um ein Nebenmodul handelt, ergibt sich die Hauptmodulnummer aus der Modulnummer 
            'geteilt durch 100 und abgerundet auf eine ganze Zahl
            Dim enuOberModul As EnumModul = penuModul \ 100 'entspricht der Funktion Int() aus Klassik-VB

            ' The result is only the main number, e.g. 305 \ 100 = 3, not the main module's enum
            ' value 300; GetModulEnumByNr(3, 0) turns it back into that enum.
            Return enuOberModul
        End Function

        Public Shared Function GetIstHauptModul(ByVal penuModulEnum As EnumModul) As Boolean

            ' Unbekannt is tested first, so it is never reported as a main module, whatever its
            ' number.
            If penuModulEnum = EnumModul.Unbekannt Then
                Return False
            Else
                ' A main module's number ends in 00: 300 Mod 100 = 0 gives True, while 305 Mod 100
                ' = 5 gives False. The test looks only at the number, so it can also be True for a
                ' value EnumModul does not define.
                Return (CInt(penuModulEnum) Mod 100 = 0)
            End If

        End Function

        Public Shared Function GetModulEnumByNr(ByVal pintHauptModulNr As Int32, ByVal pintUnterModulNr As Int32) As EnumModul

            ' Inverse of GetHauptModulNr and GetUnterModulNr: (3, 5) gives 305 if EnumModul
            ' defines it, else Unbekannt, and (3, 0) gives the main module itself. A sub number of
            ' 100 or more carries into the main part, e.g. (3, 105) gives 405.
            Dim intModulNr As Int32 = pintHauptModulNr * 100 + pintUnterModulNr
            If [Enum].IsDefined(GetType(EnumModul), intModulNr) Then
                ' Returned through an implicit Int32-to-EnumModul conversion; the IsDefined check
                ' above ensures it names a member.
                Return intModulNr
            Else
                Return EnumModul.Unbekannt
            End If

        End Function

        Public Shared Function GetModulEnums() As List(Of EnumModul)

            ' Enum.GetValues yields every member, Unbekannt included, sorted by value, so for
            ' example 300, 301 and 305 come before 400.
            Return [Enum].GetValues(GetType(EnumModul)).Cast(Of EnumModul).ToList

        End Function

        ''' <summary>
        ''' These display names feed ModulName and the error text of GetProgramFileName; any member
        ''' without a Case, Unbekannt among them, yields an empty string.
        ''' </summary>
        Public Shared Function GetModulName(ByVal penuModul As EnumModul) As String
            Dim strModulName As String = ""
            Select Case penuModul
                Case EnumModul.VelveLor
                    strModulName = "VelveLor"
                Case EnumModul.GAEB
                    strModulName = "GAEB-Schnittstelle"
                Case EnumModul.ProjektHolzliste
                    strModulName = "Projekt-Holzliste"
                Case EnumModul.VelveLorStandard
                    strModulName = "Velvelor Standard"
                Case EnumModul.Outlook
                    strModulName = "Outlook-Anbindung"
                Case EnumModul.Mareon
                    strModulName = "Mareon-Schnittstelle"
                Case EnumModul.VariantenRechnung
                    strModulName = "Variantenrechnung"
                Case EnumModul.OeNorm
                    strModulName = "ÖNorm"
                Case EnumModul.BRZSchnittstelle
                    strModulName = "BRZ-Schnittstelle"
                Case EnumModul.WinCAD3DImport
                    strModulName = "WinCAD 3D Datenimport"
                Case EnumModul.GBG
                    strModulName = "GBG-Schnittstelle"
                Case EnumModul.GoBD
                    strModulName = "GoBD-Schnittstelle"
                Case EnumModul.Akkordlohn
                    strModulName = "Akkordlohn für Nachkalkulation"
                Case EnumModul.CaldeCalc
                    strModulName = "CaldeCalc"
                Case EnumModul.ChefInfoSystem
                    strModulName = "ChefInfoSystem"
                Case EnumModul.CodexApp
                    strModulName = "Codex-App Anbindung"
                Case EnumModul.Immo
                    strModulName = "Immo-Handwerkerportal-Schnittstelle"
                Case EnumModul.TelBuchCD
                    strModulName = "Telefonbuch-CD Anbindung"
                Case EnumModul.TomTomWebfleet
                    strModulName = "Tom Tom Webfleet Anbindung"
                Case EnumModul.DiTime
                    strModulName = "DiTime Anbindung"
                Case EnumModul.AusschreibenDE
                    strModulName = "Ausschreiben.de"
                Case EnumModul.WinAusbau
                    strModulName = "WinAusbau-Erweiterungen"
                Case EnumModul.Rapport
                    strModulName = "Rapport-Erfassung"
                Case EnumModul.LANNOVEL
                    strModulName = "LANNOVEL-Schnittstelle"
                Case EnumModul.LeistungenDach
                    strModulName = "Leistungen Dach"
                Case EnumModul.QuickLohn
                    strModulName = "Quick-Lohn"
                Case EnumModul.Lodas
                    strModulName = "DATEV LODAS"
                Case EnumModul.LohnUndGehalt
                    strModulName = "DATEV Lohn und Gehalt"
                Case EnumModul.XRechnung
                    strModulName = "XRechnung"
                Case EnumModul.SageHRSuiteImportExport
                    strModulName = "Sage HR Suite Import/Export"
                Case EnumModul.DrohnenAufmass
                    strModulName = "Drohnen-Aufmaß"
                Case EnumModul.ERechPaket
                    strModulName = "E-Rechnungspaket"
                Case EnumModul.IDSSchnittstelle
                    strModulName = "IDS-Schnittstelle"
                Case EnumModul.WinOpos
                    strModulName = "WinOP"
                Case EnumModul.Budgetplanung
                    strModulName = "Budget-Planung"
                Case EnumModul.DATEV
                    strModulName = "DATEV-Schnittstelle"
                Case EnumModul.SIMBA
                    strModulName = "SIMBA-Schnittstelle"
                Case EnumModul.ProfiBuchen
                    strModulName = "ProfiBuchen"
                Case EnumModul.Pelsaria
                    strModulName = "Pelsaria-Schnittstelle"
                Case EnumModul.Rechnungspruefung
                    strModulName = "Profi Rechnungsprüfung"
                Case EnumModul.WinArchiv
                    strModulName = "WinArchiv"
                Case EnumModul.WinJournal
                    ' This display name does not follow the member name; the program file, key and
                    ' INI name for this module use VelvelorJournal instead.
                    strModulName = "OneNoteAddIn"
                Case EnumModul.WinPlaner
                    strModulName = "WinPlaner"
                Case EnumModul.ProjektStundenNachweis
                    strModulName = "Projekt-Stundennachweis"
                Case EnumModul.WinMemo
                    strModulName = "WinMemo"
                Case EnumModul.WordMakro
                    strModulName = "WordAddIn"
                Case EnumModul.WinTelefonie
                    strModulName = "WinTelefonie"
                Case EnumModul.WinZeit
                    strModulName = "WinZeit"
                Case EnumModul.WinFotoPlus
                    strModulName = "WinFoto+"
                Case EnumModul.WinControl
                    strModulName = "WinControl"
                Case EnumModul.WinBZP
                    strModulName = "WinBZP"
                Case EnumModul.WinMail
                    strModulName = "WinMail"
                Case EnumModul.WinMailPro
                    strModulName = "WinMail Pro"
                Case EnumModul.WinBarcode
                    strModulName = "WinBarcode"
                Case EnumModul.WinTelefoniePlus
                    strModulName = "WinTelefonie+"
                Case EnumModul.WinArchivDMS
                    strModulName = "WinArchivDMS"
                Case EnumModul.WinGALLENEX
                    strModulName = "WinGALLENEX"
            End Select

            Return strModulName
        End Function

        ''' <summary>
        ''' Only the listed modules have a program file. Any other module, Unbekannt included,
        ''' raises ArgumentException, and its message shows GetModulName's text, which is empty for
        ''' Unbekannt.
        ''' </summary>
        Public Shared Function GetProgramFileName(ByVal penuModul As EnumModul) As String

            Dim strProgrammName As String = ""
            Dim strExeFileName As String = ""
            Select Case penuModul
                ' WinMail matches this empty Case and returns an empty string instead of reaching
                ' Case Else, because VB Select Case never falls through to the next Case.
                Case EnumModul.WinMail
                Case EnumModul.VelveLor
                    strExeFileName = "Velvelor.exe"
                Case EnumModul.WinBZP
                    strExeFileName = "WinBZP.exe"
                Case EnumModul.WinPlaner
                    strExeFileName = "WinPlaner.exe"
                Case EnumModul.WinArchiv
                    strExeFileName = "WinArchiv.exe"
                Case EnumModul.WinOpos
                    strExeFileName = "op.exe"
                Case EnumModul.WinJournal
                    strExeFileName = "VelvelorJournal.exe"
                Case EnumModul.WinMemo
                    strExeFileName = "WinMemo.exe"
                Case EnumModul.WordMakro
                    strExeFileName = "CopyMacro.exe"
                Case EnumModul.WinTelefonie
                    strExeFileName = "WinTelefonie.exe"
                Case EnumModul.WinFotoPlus
                    strExeFileName = "WinFotoKomfortPlus.exe"
                Case EnumModul.WinControl
                    strExeFileName = "Geräteverwaltung.exe"
                Case EnumModul.WinBarcode
                    strExeFileName = "WinBarcode.exe"
                Case EnumModul.WinTelefoniePlus
                    strExeFileName = "WinTelefoniePlus.exe"
                Case EnumModul.WinArchivDMS
                    strExeFileName = "WinArchivDMS.exe"
                Case EnumModul.WinGALLENEX
                    strExeFileName = "WinGALLENEX.exe"
                Case Else
                    Throw New ArgumentException("Fehler: ungültige Modul-Angabe: '" & GetModulName(penuModul) & "' In Modul.GetProgramFileName()")
            End Select
            strProgrammName = strExeFileName

            Return strProgrammName
        End Function

        ''' <summary>
        ''' Unlike GetProgramFileName, this never throws: unlisted modules, WinMail and Unbekannt
        ''' return "". Several modules share the Velvelor folder.
        ''' </summary>
        Public Shared Function GetProgramFolder(ByVal penuModul As EnumModul) As String

            Dim strProgrammName As String = ""
            Dim strExeFileNameFolder As String = ""

            Select Case penuModul
                Case EnumModul.VelveLor
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinBZP
                    strExeFileNameFolder = "WinBZP"
                Case EnumModul.WinPlaner
                    strExeFileNameFolder = "WinPlaner"
                Case EnumModul.WinArchiv
                    strExeFileNameFolder = "WinArchiv"
                Case EnumModul.WinOpos
                    ' WinOpos, WinJournal, WinMemo, WordMakro, WinTelefonie and WinFotoPlus all
                    ' map to the Velvelor folder, while each keeps its own file name in
                    ' GetProgramFileName.
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinJournal
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinMemo
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WordMakro
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinTelefonie
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinFotoPlus
                    strExeFileNameFolder = "Velvelor"
                Case EnumModul.WinControl
                    strExeFileNameFolder = "WinControl"
                Case EnumModul.WinBarcode
                    strExeFileNameFolder = "WinBarcode"
                Case EnumModul.WinTelefoniePlus
                    strExeFileNameFolder = "WinTelefoniePlus"
                Case EnumModul.WinArchivDMS
                    strExeFileNameFolder = "WinArchivDMS"
                Case EnumModul.WinGALLENEX
                    strExeFileNameFolder = "WinGALLENEX"
                Case EnumModul.WinMail

            End Select
            strProgrammName = strExeFileNameFolder

            Return strProgrammName

        End Function

        ''' <summary>
        ''' Also covers WinZeit, which GetProgramFileName rejects and GetProgramFolder maps to an
        ''' empty string, so a key can exist without a program file; WinMail and every unlisted
        ''' module return an empty string.
        ''' </summary>
        Public Shared Function GetProgramKey(ByVal penuModul As EnumModul) As String

            Select Case penuModul
                Case EnumModul.VelveLor
                    Return "Velvelor"
                Case EnumModul.WinTelefonie
                    Return "WinTelefonie"
                Case EnumModul.WinOpos
                    Return "OP"
                Case EnumModul.WinPlaner
                    Return "WinPlaner"
                Case EnumModul.WinArchiv
                    Return "WinArchiv"
                Case EnumModul.WinJournal
                    Return "VelvelorJournal"
                Case EnumModul.WordMakro
                    Return "WordMacro"
                Case EnumModul.WinMemo
                    Return "WinMemo"
                Case EnumModul.WinZeit
                    Return "WinZeit"
                Case EnumModul.WinFotoPlus
                    Return "WinFoto"
                Case EnumModul.WinBZP
                    Return "WinBZP"
                Case EnumModul.WinControl
                    Return "WinControl"
                Case EnumModul.WinBarcode
                    Return "WinBarcode"
                Case EnumModul.WinTelefoniePlus
                    Return "WinTelefoniePlus"
                Case EnumModul.WinArchivDMS
                    Return "WinArchivDMS"
                Case EnumModul.WinGALLENEX
                    Return "WinGALLENEX"
                Case EnumModul.WinMail
                    ' Gives the same result as the final return below; WinMail is just named
                    ' explicitly.
                    Return ""
            End Select

            Return ""

        End Function

        ''' <summary>
        ''' Returns an empty string for WinArchivDMS even though it has a program file, folder and
        ''' key, and likewise for WinMail and every unlisted module.
        ''' </summary>
        Public Shared Function GetSetupIniFileName(ByVal penuModul As EnumModul) As String

            Select Case penuModul
                Case EnumModul.VelveLor
                    Return "cdSetupVelvelor.ini"
                Case EnumModul.WinTelefonie
                    Return "cdSetupWinTelefonie.ini"
                Case EnumModul.WinOpos
                    Return "cdSetupWinOP.ini"
                Case EnumModul.WinPlaner
                    Return "cdSetupWinPlaner.ini"
                Case EnumModul.WinArchiv
                    Return "cdSetupWinArchiv.ini"
                Case EnumModul.WinJournal
                    Return "cdSetupVelvelorJournal.ini"
                Case EnumModul.WordMakro
                    Return "cdSetupWordMacro.ini"
                Case EnumModul.WinMemo
                    Return "cdSetupWinMemo.ini"
                Case EnumModul.WinZeit
                    Return "cdSetupWinZeit.ini"
                Case EnumModul.WinFotoPlus
                    Return "cdSetupWinFoto.ini"
                Case EnumModul.WinBZP
                    Return "cdSetupWinBZP.ini"
                Case EnumModul.WinControl
                    Return "cdSetupWinControl.ini"
                Case EnumModul.WinBarcode
                    Return "cdSetupWinBarcode.ini"
                Case EnumModul.WinTelefoniePlus
                    Return "cdSetupWinTelefoniePlus.ini"
                Case EnumModul.WinGALLENEX
                    Return "cdSetupWinGALLENEX.ini"
                Case EnumModul.WinMail
                    Return ""
                Case EnumModul.WinArchivDMS
                    Return ""
            End Select

            Return ""

        End Function

        ''' <summary>
        ''' Complement of GetHauptModulEnums within GetModulEnums minus Unbekannt, in the same value
        ''' order. The non-short-circuit And evaluates both tests, which is harmless here because
        ''' neither changes state.
        ''' </summary>
        Public Shared Function GetUnterModulEnums() As List(Of EnumModul)
            Dim retList As List(Of EnumModul) = New List(Of EnumModul)

            For Each pEnumModul As EnumModul In GetModulEnums()

                'Unbekannt hat die Modulnummer Null und ist kein Untermodul
                If (Not GetIstHauptModul(pEnumModul)) And pEnumModul <> EnumModul.Unbekannt Then
                    retList.Add(pEnumModul)
                End If

            Next

            Return retList
        End Function

        ''' <summary>
        ''' Example: 305 Mod 100 = 5, while a main module such as 300 yields 0. VB Mod keeps the
        ''' sign of the dividend, so a negative value would give a negative sub number.
        ''' </summary>
        Public Shared Function GetUnterModulNr(ByVal penuModul As EnumModul) As Int32
            'Die Unter-Modulnummer erhält man, wenn man die Modulnummer 'rechnerisch' durch 100 teilt und den 
            'Rest (die letzten beiden Ziffern der Zahl) ermittelt.
            Return penuModul Mod 100 'entspricht der Funktion Mod aus Klassik-VB
        End Function


#End Region

#Region " Eigenschaften "
#End Region

    End Class

End Namespace
