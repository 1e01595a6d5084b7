' Chooses and builds the export table for a given table name, passing along the export options
' fixed when the factory was constructed. The constructor only copies its arguments into fields.
' TabelleErstellen matches the name and address kind in upper case, so the comparison ignores
' letter case. For BUCHUNGSSTAPEL it builds a PelsariaTabelleBuchungsstapel whose flags differ
' between customers and suppliers, and for ZAHLUNGSBEDINGUNGEN it builds a
' PelsariaTabelleZahlungsbedingungen. Any other name, or any address kind other than KUNDE or
' LIEFERANT for the booking table, raises ArgumentException.
Imports Common.VB.Classes
Imports Common.VB.Data.DBConstants.Versionsdaten.Arbeitswochentage
Namespace Classes
Public Class TabellenFabrik

    ''' <summary>
    ''' Filled from the constructor parameter pblnKundenNrNachSachkonto despite the different name,
    ''' and passed as the third argument to both booking table calls.
    ''' </summary>
    Private _KontoNrNachSachkonto As Boolean
    Private _KundenNrVon As String
    Private _KundenNrBis As String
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
    Private _MitBelegen As Boolean
    Private _StandardBankKonto As String
    ''' <summary>
    ''' Filled from pblnKundennrSachkontoAuffuellen and passed as the nineteenth argument in both
    ''' booking table calls.
    ''' </summary>
    Private _KontoNrSachkontoAuffuellen As Boolean
    Private _BuchungstypUebergabe As Boolean
    Private _NurGeänderteAdressenAusgeben As Boolean
    Private _AusgabeBemerkung As Boolean
    Private _LetztesExportDatum As String
    Private _Festschreibung As Boolean
    ''' <summary>
    ''' Passed first to every table this factory creates, so all of them share one data access
    ''' object.
    ''' </summary>
    Private _DA As Common.VB.Classes.DataAccess

    ''' <summary>
    ''' Parameter order here differs from the argument order used in TabelleErstellen; for instance
    ''' pstrStandardBankKonto comes after the Boolean flags. Callers must follow this signature, not
    ''' the one of the table classes.
    ''' </summary>
    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess,
                   ByVal pblnKundenNrNachSachkonto As Boolean,
                   ByVal pstrKundenNrVon As String,
                   ByVal pstrKundenNrBis As String,
                   ByVal pstrDatumVon As String,
                   ByVal pstrDatumBis As String,
                   ByVal pstrBezBuchungsstapel As String,
                   ByVal pstrKostenstelle1 As String,
                   ByVal pstrKostenstelle2 As String,
                   ByVal pstrBuchungstext As String,
                   ByVal pblnZahlungExportieren As Boolean,
                   ByVal pblnGutschriftExportieren As Boolean,
                   ByVal pblnZahlungKontoGegenKontoTauschen As Boolean,
                   ByVal pblnRechGutGegenKontoTauschen As Boolean,
                   ByVal pblnBeiSchlussRechnungNurRestbetrag As Boolean,
                   ByVal pblnGegenKontoStattLieferantNr As Boolean,
                   ByVal pstrStandardBankKonto As String,
                   ByVal pblnKundennrSachkontoAuffuellen As Boolean,
                   ByVal pblnBuchungstypUebergabe As Boolean,
                   ByVal pblnNurGeänderteAdressenAusgeben As Boolean,
        ByVal pstrLetztesExportDatum As String,
                   ByVal pblnMitBelegen As Boolean,
                   ByVal pblnFestschreibung As Boolean)

        Me._DA = pDA
        Me._KontoNrNachSachkonto = pblnKundenNrNachSachkonto
        Me._KontoNrSachkontoAuffuellen = pblnKundennrSachkontoAuffuellen
        Me._KundenNrVon = pstrKundenNrVon
        Me._KundenNrBis = pstrKundenNrBis
        Me._Datum_von = pstrDatumVon
        Me._Datum_bis = pstrDatumBis
        Me._BezeichnungBuchungsstapel = pstrBezBuchungsstapel
        Me._Kostenstelle1 = pstrKostenstelle1
        Me._Kostenstelle2 = pstrKostenstelle2
        Me._Buchungstext = pstrBuchungstext
        Me._ZahlungExportieren = pblnZahlungExportieren
        Me._GutschriftExportieren = pblnGutschriftExportieren
        Me._ZahlungKontoGegenkontoTauschen = pblnZahlungKontoGegenKontoTauschen
        Me._RechGutKontoGegenkontoTauschen = pblnRechGutGegenKontoTauschen
        Me._BeiSchlussRechNurRestbetrag = pblnBeiSchlussRechnungNurRestbetrag
        Me._GegenkontoStattLieferantNr = pblnGegenKontoStattLieferantNr
        Me._StandardBankKonto = pstrStandardBankKonto
        Me._BuchungstypUebergabe = pblnBuchungstypUebergabe
        Me._NurGeänderteAdressenAusgeben = pblnNurGeänderteAdressenAusgeben
        Me._LetztesExportDatum = pstrLetztesExportDatum
        Me._MitBelegen = pblnMitBelegen
        Me._Festschreibung = pblnFestschreibung

    End Sub

    ''' <summary>
    ''' pstrAdressArt matters only for BUCHUNGSSTAPEL; the payment terms table ignores it.
    ''' </summary>
    Public Function TabelleErstellen(ByVal pstrTabellenName As String, ByVal pstrAdressArt As String) As Interfaces.ITabelle

        Dim objRueck As Interfaces.ITabelle

        ' UCase makes the match case-insensitive, so "Zahlungsbedingungen" and
        ' "ZAHLUNGSBEDINGUNGEN" select the same branch.
        Select Case UCase(pstrTabellenName)
            Case "BUCHUNGSSTAPEL"
                If UCase(pstrAdressArt) = "KUNDE" Then
                    ' The arguments are positional and must follow the constructor of
                    ' PelsariaTabelleBuchungsstapel. If that constructor gains or reorders a
                    ' parameter, both calls need the change. For customers, the second and
                    ' seventeenth arguments are False, while _BeiSchlussRechNurRestbetrag (16th)
                    ' and _BuchungstypUebergabe (20th) are passed through.
                    objRueck = New PelsariaTabelleBuchungsstapel(Me._DA,
                                                     False,
                                                     _KontoNrNachSachkonto,
                                                     _KundenNrVon,
                                                     _KundenNrBis,
                                                     _Datum_von,
                                                     _Datum_bis,
                                                     _BezeichnungBuchungsstapel,
                                                     _Kostenstelle1,
                                                     _Kostenstelle2,
                                                     _Buchungstext,
                                                     _ZahlungExportieren,
                                                     _GutschriftExportieren,
                                                     _ZahlungKontoGegenkontoTauschen,
                                                     _RechGutKontoGegenkontoTauschen,
                                                     _BeiSchlussRechNurRestbetrag,
                                                     False,
                                                     Me._StandardBankKonto,
                                                     _KontoNrSachkontoAuffuellen,
                                                     _BuchungstypUebergabe,
                                                     _MitBelegen,
                                                     _Festschreibung)
                ElseIf UCase(pstrAdressArt) = "LIEFERANT" Then
                    ' For suppliers the second argument is True, while the sixteenth and twentieth
                    ' are forced to False. Only this branch passes _GegenkontoStattLieferantNr
                    ' through as the seventeenth argument.
                    objRueck = New PelsariaTabelleBuchungsstapel(Me._DA,
                                                     True,
                                                     _KontoNrNachSachkonto,
                                                     _KundenNrVon,
                                                     _KundenNrBis,
                                                     _Datum_von,
                                                     _Datum_bis,
                                                     _BezeichnungBuchungsstapel,
                                                     _Kostenstelle1,
                                                     _Kostenstelle2,
                                                     _Buchungstext,
                                                     _ZahlungExportieren,
                                                     _GutschriftExportieren,
                                                     _ZahlungKontoGegenkontoTauschen,
                                                     _RechGutKontoGegenkontoTauschen,
                                                     False,
                                                     _GegenkontoStattLieferantNr,
                                                     Me._StandardBankKonto,
                                                     _KontoNrSachkontoAuffuellen,
                                                     False,
                                                     _MitBelegen,
                                                     _Festschreibung)
                Else
                    ' The message is the same as for an unknown table name, so the message text
                    ' alone cannot tell which argument was rejected.
                    Throw New ArgumentException("Tabellen Name nicht korrekt erkannt")
                End If

            Case "ZAHLUNGSBEDINGUNGEN"
                ' WJ_Beginn is passed as an empty string, so the header of this table always has
                ' an empty WJ_Beginn.
                objRueck = New PelsariaTabelleZahlungsbedingungen(Me._DA, "")

            Case Else
                Throw New ArgumentException("Tabellen Name nicht korrekt erkannt")

        End Select

        ' objRueck is assigned on every path that does not throw, so a returned value is never
        ' Nothing.
        Return objRueck

    End Function


End Class
End Namespace
