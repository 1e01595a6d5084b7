' Defines the numeric module identifiers and exposes them to COM, so COM callers see the same
' integer values. Values fall into hundred-wide blocks for each product segment, as the summaries
' mark. A member's number decides its block, not where it is declared. Unbekannt = 0 is the value
' of an unset variable.
Namespace Common.VB.Classes
<System.Runtime.InteropServices.ComVisible(True)>
Public Enum EnumModul
    ''' <summary>
    ''' 100-199: Produkte aus Segment Handwerk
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

    ''' <summary>
    ''' WinBZP is the only member numbered from 200 to 299, and that range has no segment summary.
    ''' </summary>
    WinBZP = 200

    ''' <summary>
    ''' 300-399: Produkte aus Segment Bauplanung
    ''' </summary>
    WinPlaner = 300
    ProjektStundenNachweis = 301

    ''' <summary>
    ''' 400-499: Produkte aus Segment Archivierung/Dokumentenmanagement
    ''' </summary>
    WinArchiv = 400

    ''' <summary>
    ''' 500-599: Produkte aus Segment Verwaltung
    ''' </summary>
    WinOpos = 500
    Budgetplanung = 501
    DATEV = 502
    SIMBA = 503

    ''' <summary>
    ''' 600-699: Produkte aus Segment Erweiterungen
    ''' </summary>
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

    ''' <summary>
    ''' Although it is declared after the 1500 entry, its value of 127 places it in the 100-199
    ''' block, continuing from QuickLohn = 126 up to 130.
    ''' </summary>
    Lodas = 127

    LohnUndGehalt = 128

    XRechnung = 129

    SageHRSuiteImportExport = 130

End Enum
End Namespace
