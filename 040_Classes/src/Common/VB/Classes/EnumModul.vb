' Lists the program's modules as integer codes, with Unbekannt = 0 as the default value of any
' unset EnumModul. The codes fall into numbered blocks: 100–132, 200, 300–301, 400, 500–506, and
' then hundreds from 600 to 1600. ComVisible exposes the enum to COM clients, so they see these
' same numbers.
Namespace Common.VB.Classes

    ''' <summary>
    ''' COM callers work with the numeric values, so renumbering a member changes what they receive.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Enum EnumModul
        ''' <summary>
        ''' Zero is the value of an uninitialized EnumModul variable, so an unset module reads as
        ''' Unbekannt.
        ''' </summary>
        Unbekannt = 0
        VelveLor = 100
        ProjektHolzliste = 101
        VelveLorStandard = 102
        Outlook = 103
        VariantenRechnung = 104
        OeNorm = 105
        BRZSchnittstelle = 106
        WinCAD3DImport = 107
        GBG = 108
        GoBD = 109
        GAEB = 110
        Akkordlohn = 111
        WinZeit = 112
        CaldeCalc = 113
        ChefInfoSystem = 114
        CodexApp = 115
        Immo = 116
        TelBuchCD = 117
        TomTomWebfleet = 118
        DiTime = 119
        LANNOVEL = 120
        AusschreibenDE = 121
        WinAusbau = 122
        Rapport = 123
        Mareon = 124
        LeistungenDach = 125
        QuickLohn = 126
        Lodas = 127
        LohnUndGehalt = 128
        XRechnung = 129
        SageHRSuiteImportExport = 130
        DrohnenAufmass = 131
        ERechPaket = 132
        ''' <summary>
        ''' Each jump to a new hundred opens a new block; a new member needs an unused number or it
        ''' will share its value with an existing member.
        ''' </summary>
        WinBZP = 200
        WinPlaner = 300
        ProjektStundenNachweis = 301
        WinArchiv = 400
        WinOpos = 500
        Budgetplanung = 501
        DATEV = 502
        SIMBA = 503
        ProfiBuchen = 504
        Pelsaria = 505
        Rechnungspruefung = 506
        WinJournal = 600
        WinMemo = 700
        WordMakro = 800
        WinTelefonie = 900
        WinFotoPlus = 1000
        WinControl = 1100
        WinMail = 1200
        WinBarcode = 1300
        WinTelefoniePlus = 1400
        WinArchivDMS = 1500
        WinGALLENEX = 1600
    End Enum
End Namespace
