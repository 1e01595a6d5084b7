' Numbers the program modules in blocks of hundreds, with related entries placed just above a
' block's base value, such as 501 to 506 after WinOpos = 500.
Namespace Common.VB.Classes
''' <summary>
''' ComVisible exposes the enum to COM clients, so its numeric values form a contract beyond .NET.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Enum EnumModul
    Unbekannt = 0

    ''' <summary>
    ''' The members that follow count up implicitly from 100, so ProjektHolzliste is 101 and
    ''' ERechPaket is 132.
    ''' </summary>
    VelveLor = 100
    ProjektHolzliste
    VelveLorStandard
    Outlook
    VariantenRechnung
    OeNorm
    BRZSchnittstelle
    WinCAD3DImport
    GBG
    GoBD
    GAEB
    Akkordlohn
    WinZeit
    CaldeCalc
    ChefInfoSystem
    CodexApp
    Immo
    TelBuchCD
    TomTomWebfleet
    DiTime
    LANNOVEL
    AusschreibenDE
    WinAusbau
    Rapport
    Mareon
    LeistungenDach
    QuickLohn
    Lodas
    LohnUndGehalt
    XRechnung
    SageHRSuiteImportExport
    DrohnenAufmass
    ''' <summary>
    ''' A new implicit member goes after this one, because inserting it earlier would shift every
    ''' later value by one.
    ''' </summary>
    ERechPaket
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
