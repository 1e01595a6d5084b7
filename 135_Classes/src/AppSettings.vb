''' <summary>
''' Die Anwendungseinstellungen der DATEV-Schnittstelle: von Program.GetAppSettings aus den
''' Command-Line-Parametern gesetzt und an die TabellenFabrik weitergegeben.
''' </summary>
Module AppSettings

    ''' <summary>Dateiformate, die die TabellenFabrik kennt.</summary>
    Public ReadOnly Property BekannteDateiFormate As String() = {"DATEV_2015", "DATEV_2018"}

    ''' <summary>
    ''' This has no initializer, so it stays Nothing until assigned. The String properties below
    ''' start as "" and so read empty when never set.
    ''' </summary>
    Public Property DataAccess As Common.VB.Classes.DataAccess

    Public Property DateiFormat As String = ""
    Public Property DateiPfad As String = ""
    Public Property Modus As String = ""
    Public Property Tabelle As String = ""

    ''' <summary>
    ''' Identifiers are kept as text, so any leading zeros in a value stay as given.
    ''' </summary>
    Public Property BeraterNr As String = ""
    Public Property MandantenNr As String = ""
    Public Property WJ_Beginn As String = ""
    ''' <summary>
    ''' Integer and Boolean properties in this module start at 0 and False when never assigned.
    ''' </summary>
    Public Property Sachkontenlaenge As Integer

    Public Property KundenNrNachSachkonto As Boolean
    Public Property KundenNrSachkontoAuffuellen As Boolean
    Public Property KundenNrVon As String = ""
    Public Property KundenNrBis As String = ""

    Public Property AdressArt As String = ""
    Public Property NurGeänderteAdressenAusgeben As Boolean
    ''' <summary>
    ''' This date is held as a String, like WJ_Beginn, Datum_von and Datum_bis, so an unset date
    ''' reads "" rather than a default Date.
    ''' </summary>
    Public Property LetztesExportDatum As String = ""
    Public Property GegenkontoStattLieferantenNr As Boolean

    Public Property Datum_von As String = ""
    Public Property Datum_bis As String = ""
    Public Property WKZ As String = ""
    Public Property StandardBankkonto As String = ""
    Public Property BezeichnungBuchungsstapel As String = ""
    Public Property Kostenstelle1 As String = ""
    Public Property Kostenstelle2 As String = ""
    Public Property Buchungstext As String = ""
    Public Property ZahlungExportieren As Boolean
    Public Property GutschriftExportieren As Boolean
    Public Property ZahlungKontoGegenkontoTauschen As Boolean
    Public Property RechGutschriftKontoGegenkontoTauschen As Boolean
    Public Property MitBelegen As Boolean
    Public Property Festschreibung As Boolean
    Public Property BeiSchlussRechnungNurRestbetrag As Boolean
    Public Property BuchungstypUebergabe As Boolean
    Public Property AusgabeBemerkung As Boolean
    Public Property BeiZahlungTRKundenkontoStattErloese As Boolean

End Module
