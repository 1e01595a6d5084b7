''' <summary>
''' The settings of one import/export run: filled by AlvaRiaModel.SetAppSettings from the
''' AlvaRiaArguments and read by the factory and the Pelsaria tables.
''' </summary>
Module AppSettings

    ''' <summary>
    ''' Stays Nothing until the run sets it; as a Module member it is shared by the whole process.
    ''' </summary>
    Public Property DataAccess As Common.VB.Classes.DataAccess
    Public Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement

    ''' <summary>
    ''' Because every property is shared, a second run in the same process sees the values the first
    ''' run left unless they are set again.
    ''' </summary>
    Public Property DateiPfad As String = ""
    Public Property OrdnerPfad As String = ""
    Public Property Modus As String = ""
    Public Property Tabelle As String = ""
    ''' <summary>
    ''' UserNr starts at 0 when no user is set.
    ''' </summary>
    Public Property UserNr As Integer
    Public Property WDUserDisplayName As String = ""

    Public Property AdressArt As String = ""
    ''' <summary>Buchungsdatum von/bis als Text "yyyyMMdd".</summary>
    Public Property Datum_von As String = ""
    Public Property Datum_bis As String = ""
    Public Property WKZ As String = ""
    Public Property BezeichnungBuchungsstapel As String = ""
    Public Property Buchungstext As String = ""
    Public Property StandardBankkonto As String = ""
    Public Property Kostenstelle1 As String = ""
    Public Property Kostenstelle2 As String = ""
    ''' <summary>
    ''' The export switches all start False, so an option is off unless the run turns it on.
    ''' </summary>
    Public Property ZahlungExportieren As Boolean
    Public Property GutschriftExportieren As Boolean
    Public Property MitBelegen As Boolean
    Public Property Festschreibung As Boolean
    Public Property BuchungstypUebergabe As Boolean

    ''' <summary>
    ''' Customer number limits are text, so any comparison against them is a text comparison unless
    ''' the reader converts them.
    ''' </summary>
    Public Property KundenNrVon As String = ""
    Public Property KundenNrBis As String = ""
    Public Property KundenNrNachSachkonto As Boolean
    Public Property KundenNrSachkontoAuffuellen As Boolean
    Public Property ZahlungKontoGegenkontoTauschen As Boolean
    Public Property RechGutschriftKontoGegenkontoTauschen As Boolean
    Public Property BeiSchlussRechnungNurRestbetrag As Boolean
    Public Property GegenkontoStattLieferantenNr As Boolean
    Public Property NurGeänderteAdressenAusgeben As Boolean
    ''' <summary>
    ''' Stays "" until a previous export date is supplied.
    ''' </summary>
    Public Property LetztesExportDatum As String = ""

End Module
