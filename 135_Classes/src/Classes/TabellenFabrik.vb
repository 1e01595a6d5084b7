' Creates the table object for a DATEV export from a fixed set of export settings. The constructor
' only copies its arguments into fields. TabelleErstellen then reads the DATEV version from the
' file format string. From the requested table name and address type, it builds a debtor/creditor,
' booking-batch or payment-terms table and passes on the settings that table takes. An unsupported
' format, name or address type yields Nothing, and so does any exception during construction,
' which is also shown in an error dialog.
Namespace Classes
Public Class TabellenFabrik
  Private _DA As Common.VB.Classes.DataAccess
  ''' <summary>
  ''' Expected as "DATEV_" followed by a year, for example "DATEV_2018". The prefix is matched
  ''' case-insensitively.
  ''' </summary>
  Private _DateiFormat As String
  Private _BeraterNr As String
  Private _MandantenNr As String
  Private _WJ_Beginn As String
  Private _SachkontenLaenge As Integer
  Private _KontoNrNachSachkonto As Boolean
  Private _KontoNrSachkontoAuffuellen As Boolean
  Private _KundenNrVon As String
  Private _KundenNrBis As String
  ''' <summary>
  ''' Date bounds are kept as strings and passed unchanged to the booking-batch table.
  ''' </summary>
  Private _Datum_von As String
  Private _Datum_bis As String
  Private _BezeichnungBuchungsstapel As String
  Private _Kostenstelle1 As String
  Private _Kostenstelle2 As String
  Private _Buchungstext As String
  Private _ZahlungExportieren As Boolean
  Private _GutschriftExportieren As Boolean
  Private _ZahlungKontoGegenkontoTauschen As Boolean
  Private _RechGutKontoGegenkontoTauschen As Boolean
  Private _BeiSchlussRechNurRestbetrag As Boolean
  Private _GegenkontoStattLieferantNr As Boolean
  Private _StandardBankKonto As String
  Private _BuchungstypUebergabe As Boolean
  Private _NurGeänderteAdressenAusgeben As Boolean
  Private _LetztesExportDatum As String
  Private _MitBelegen As Boolean
  Private _BeiZahlungTRKundenkontoStattErloese As Boolean
  Private _AusgabeBemerkung As Boolean
  Private _Festschreibung As Boolean

  ''' <summary>
  ''' The parameter order differs from the field order. For example, pblnKundennrSachkontoAuffuellen
  ''' comes after pstrStandardBankKonto, and pblnFestschreibung comes before pblnAusgabeBemerkung.
  ''' Positional callers must follow this signature exactly.
  ''' </summary>
  Public Sub New(pDA As Common.VB.Classes.DataAccess, pstrDateiFormat As String,
                 pstrBeraterNr As String, pstrMandantenNr As String, pstrWJ_Beginn As String,
                 pintSachkontenLaenge As Integer, pblnKundenNrNachSachkonto As Boolean, pstrKundenNrVon As String,
                 pstrKundenNrBis As String, pstrDatumVon As String, pstrDatumBis As String,
                 pstrBezBuchungsstapel As String, pstrKostenstelle1 As String, pstrKostenstelle2 As String,
                 pstrBuchungstext As String, pblnZahlungExportieren As Boolean, pblnGutschriftExportieren As Boolean,
                 pblnZahlungKontoGegenKontoTauschen As Boolean, pblnRechGutGegenKontoTauschen As Boolean, pblnBeiSchlussRechnungNurRestbetrag As Boolean, pblnGegenKontoStattLieferantNr As Boolean, pstrStandardBankKonto As String,
                 pblnKundennrSachkontoAuffuellen As Boolean, pblnBuchungstypUebergabe As Boolean,
                 pblnNurGeänderteAdressenAusgeben As Boolean, pstrLetztesExportDatum As String,
                 pblnMitBelegen As Boolean, pblnFestschreibung As Boolean,
                 pblnAusgabeBemerkung As Boolean,
                 pblnBeiZahlungTRKundenkontoStattErloese As Boolean)
    _DA = pDA
    _DateiFormat = pstrDateiFormat
    _BeraterNr = pstrBeraterNr
    _MandantenNr = pstrMandantenNr
    _WJ_Beginn = pstrWJ_Beginn
    _SachkontenLaenge = pintSachkontenLaenge
    _KontoNrNachSachkonto = pblnKundenNrNachSachkonto
    _KontoNrSachkontoAuffuellen = pblnKundennrSachkontoAuffuellen
    _KundenNrVon = pstrKundenNrVon
    _KundenNrBis = pstrKundenNrBis
    _Datum_von = pstrDatumVon
    _Datum_bis = pstrDatumBis
    _BezeichnungBuchungsstapel = pstrBezBuchungsstapel
    _Kostenstelle1 = pstrKostenstelle1
    _Kostenstelle2 = pstrKostenstelle2
    _Buchungstext = pstrBuchungstext
    _ZahlungExportieren = pblnZahlungExportieren
    _GutschriftExportieren = pblnGutschriftExportieren
    _ZahlungKontoGegenkontoTauschen = pblnZahlungKontoGegenKontoTauschen
    _RechGutKontoGegenkontoTauschen = pblnRechGutGegenKontoTauschen
    _BeiSchlussRechNurRestbetrag = pblnBeiSchlussRechnungNurRestbetrag
    _GegenkontoStattLieferantNr = pblnGegenKontoStattLieferantNr
    _StandardBankKonto = pstrStandardBankKonto
    _BuchungstypUebergabe = pblnBuchungstypUebergabe
    _NurGeänderteAdressenAusgeben = pblnNurGeänderteAdressenAusgeben
    _LetztesExportDatum = pstrLetztesExportDatum
    _MitBelegen = pblnMitBelegen
    _AusgabeBemerkung = pblnAusgabeBemerkung
    _Festschreibung = pblnFestschreibung
    _BeiZahlungTRKundenkontoStattErloese = pblnBeiZahlungTRKundenkontoStattErloese
  End Sub

  ''' <summary>
  ''' Both arguments are compared after UCase, so "Kunde" and "KUNDE" select the same branch.
  ''' </summary>
  Public Function TabelleErstellen(ByVal pstrTabellenName As String, ByVal pstrAdressArt As String) As Interfaces.ITabelle
    Dim tDateiFormat As EnumDATEVVersion
    Dim tITabelle As Interfaces.ITabelle = Nothing
    Try
      Select Case True

        ' A format that does not start with DATEV_ matches no case, so Nothing is returned.
        Case UCase(_DateiFormat).StartsWith("DATEV_")
          ' Mid from position 7 yields the year part, for example "DATEV_2015" gives "2015". Any
          ' other suffix leaves tDateiFormat at the enum's default value, and a table is still
          ' created.
          Select Case Mid(_DateiFormat, Len("DATEV_") + 1)
            Case "2015"
              tDateiFormat = EnumDATEVVersion.DATEV_2015

            Case "2018"
              tDateiFormat = EnumDATEVVersion.DATEV_2018
          End Select

          Select Case True
            ' Select Case True takes the first case whose condition holds. The third constructor
            ' argument, False here and True for suppliers, separates customer tables from supplier
            ' tables.
            Case UCase(pstrTabellenName) = "DEBITOREN/KREDITOREN" And UCase(pstrAdressArt) = "KUNDE"
              ' The last argument is always False for customers; only the supplier branch passes
              ' _GegenkontoStattLieferantNr.
              tITabelle = New DATEVTabelleDebitorenKreditoren(_DA, tDateiFormat, False, _BeraterNr, _MandantenNr, _WJ_Beginn, _SachkontenLaenge, _KontoNrNachSachkonto, _KundenNrVon, _KundenNrBis, _KontoNrSachkontoAuffuellen, _NurGeänderteAdressenAusgeben, _LetztesExportDatum, False)

            Case UCase(pstrTabellenName) = "DEBITOREN/KREDITOREN" And UCase(pstrAdressArt) = "LIEFERANT"
              tITabelle = New DATEVTabelleDebitorenKreditoren(_DA, tDateiFormat, True, _BeraterNr, _MandantenNr, _WJ_Beginn, _SachkontenLaenge, _KontoNrNachSachkonto, _KundenNrVon, _KundenNrBis, _KontoNrSachkontoAuffuellen, _NurGeänderteAdressenAusgeben, _LetztesExportDatum, Me._GegenkontoStattLieferantNr)

            Case UCase(pstrTabellenName) = "BUCHUNGSSTAPEL" And UCase(pstrAdressArt) = "KUNDE"
              tITabelle = New DATEVTabelleBuchungsstapel(_DA, tDateiFormat, False, _BeraterNr, _MandantenNr, _WJ_Beginn, _SachkontenLaenge, _KontoNrNachSachkonto, _KundenNrVon, _KundenNrBis, _Datum_von, _Datum_bis, _BezeichnungBuchungsstapel, _Kostenstelle1, _Kostenstelle2, _Buchungstext, _ZahlungExportieren, _GutschriftExportieren, _ZahlungKontoGegenkontoTauschen, _RechGutKontoGegenkontoTauschen, _BeiSchlussRechNurRestbetrag, False, _StandardBankKonto, _KontoNrSachkontoAuffuellen, _BuchungstypUebergabe, _MitBelegen, _Festschreibung, _AusgabeBemerkung, _BeiZahlungTRKundenkontoStattErloese)

            Case UCase(pstrTabellenName) = "BUCHUNGSSTAPEL" And UCase(pstrAdressArt) = "LIEFERANT"
              ' Passes False where the customer branch passes _BeiSchlussRechNurRestbetrag,
              ' _BuchungstypUebergabe, _AusgabeBemerkung and _BeiZahlungTRKundenkontoStattErloese,
              ' so those settings only reach customer batches. The customer branch in turn passes
              ' False in place of _GegenkontoStattLieferantNr.
              tITabelle = New DATEVTabelleBuchungsstapel(_DA, tDateiFormat, True, _BeraterNr, _MandantenNr, _WJ_Beginn, _SachkontenLaenge, _KontoNrNachSachkonto, _KundenNrVon, _KundenNrBis, _Datum_von, _Datum_bis, _BezeichnungBuchungsstapel, _Kostenstelle1, _Kostenstelle2, _Buchungstext, _ZahlungExportieren, _GutschriftExportieren, _ZahlungKontoGegenkontoTauschen, _RechGutKontoGegenkontoTauschen, False, _GegenkontoStattLieferantNr, _StandardBankKonto, _KontoNrSachkontoAuffuellen, False, _MitBelegen, _Festschreibung, False, False)

            ' The address type is ignored here. Besides the data access and version, only
            ' _BeraterNr, _MandantenNr, _WJ_Beginn and _SachkontenLaenge are passed.
            Case UCase(pstrTabellenName) = "ZAHLUNGSBEDINGUNGEN"
              tITabelle = New DATEVTabelleZahlungsbedingungen(_DA, tDateiFormat, _BeraterNr, _MandantenNr, _WJ_Beginn, _SachkontenLaenge)

          End Select

      End Select

    Catch ex As Exception
      ' The error is shown to the user rather than rethrown, so callers only see the Nothing
      ' result.
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
    Return tITabelle
  End Function
End Class
End Namespace
