Namespace Resources
    ''' <summary>
    ''' The SELECT of each SQL repository (the resource file of the same name was not in the repository; written
    ''' from the entities in Data, whose properties the repositories fill from the columns of the same name).
    ''' Company from the global database Velvelor, the rest from the company database Velvelor&lt;FirmenNr&gt;
    ''' (tables in db/Velvelor.sql and db/VelvelorFirma.sql).
    ''' </summary>
    Friend Module SQLScripts
        Public Const SQL_SELECT_Firma As String = "SELECT RecordNr, Firmenname FROM Velvelor_Firma ORDER BY RecordNr"
        Public Const SQL_SELECT_Customer As String = "SELECT KundenNr, Name1, Ort, PLZ1, [Straße], UStID FROM SKunde_Adressen ORDER BY KundenNr"
        Public Const SQL_SELECT_Lieferanten As String = "SELECT KundenNr, Name1, Ort, PLZ1, [Straße], UStID FROM SLiefe_Adressen ORDER BY KundenNr"
        Public Const SQL_SELECT_Steuergruppendetails As String = "SELECT Nummer, MWSt AS MwSt FROM Firmen_MWSt ORDER BY Nummer"
        Public Const SQL_SELECT_Ausgangsrechnungen As String = "SELECT Belegart, Belegnummer, Betrag, Buchungsdatum, Konto, Steuer, Transaktionsnummer FROM Rechaus_Buchungen WHERE Belegart = 'Rechnung' ORDER BY Transaktionsnummer"
        Public Const SQL_SELECT_Ausgangsgutschriften As String = "SELECT Belegart, Belegnummer, Betrag, Buchungsdatum, Konto, Steuer, Transaktionsnummer FROM Rechaus_Buchungen WHERE Belegart = 'Gutschrift' ORDER BY Transaktionsnummer"
    End Module
End Namespace
