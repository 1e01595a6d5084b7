Namespace Resources
    ''' <summary>
    ''' The SELECT of each JET repository (the resource file of the same name was not in the repository): the
    ''' same queries as SQLScripts on the Access databases, whose tables carry no database prefix
    ''' (velvelor.mdb Firma, CDSKUNDE/CDSLIEFE Adressen, CDFIRMEN MWSt, cdRechaus Buchungen).
    ''' </summary>
    Friend Module JETScripts
        Public Const JET_SELECT_Firma As String = "SELECT RecordNr, Firmenname FROM Firma ORDER BY RecordNr"
        Public Const JET_SELECT_Customer As String = "SELECT KundenNr, Name1, Ort, PLZ1, [Straße], UStID FROM Adressen ORDER BY KundenNr"
        Public Const JET_SELECT_Lieferanten As String = "SELECT KundenNr, Name1, Ort, PLZ1, [Straße], UStID FROM Adressen ORDER BY KundenNr"
        Public Const JET_SELECT_Steuergruppendetails As String = "SELECT Nummer, MWSt AS MwSt FROM MWSt ORDER BY Nummer"
        Public Const JET_SELECT_Ausgangsrechnungen As String = "SELECT Belegart, Belegnummer, Betrag, Buchungsdatum, Konto, Steuer, Transaktionsnummer FROM Buchungen WHERE Belegart = 'Rechnung' ORDER BY Transaktionsnummer"
        Public Const JET_SELECT_Ausgangsgutschriften As String = "SELECT Belegart, Belegnummer, Betrag, Buchungsdatum, Konto, Steuer, Transaktionsnummer FROM Buchungen WHERE Belegart = 'Gutschrift' ORDER BY Transaktionsnummer"
    End Module
End Namespace
