' Turns semicolon-split DATANORM rows into line objects: the base class walks the rows, picks the
' record type from column 0 and collects everything in one list, while a version-specific subclass
' fills in P (price) and T (text) records. Each P row yields exactly one DatanormZeilePSatz, which
' is added even when no article gets attached to it. T rows append zero or more DatanormZeileTSatz
' entries directly to the shared list, so output order follows input order. The factory chooses
' the subclass from a version string and returns Nothing for any other value, so callers must
' check its result before calling CsvZeilenParsen.
Imports Interfaces

Namespace Classes
    ''' <summary>
    ''' Subclasses decide only the column layout; the row loop, dispatch and result order live here.
    ''' </summary>
    Public MustInherit Class DatanormCsvZeilenParserBase

        Public Function CsvZeilenParsen(plisCsvZeilen As List(Of String())) As List(Of IDatanormZeile)
            Dim lisDatanormZeilen As New List(Of IDatanormZeile)
            Dim lisrCsvZeilen As List(Of String()) = plisCsvZeilen

            ' Rows whose first field is neither "P" nor "T" are skipped, including blank lines,
            ' which Split turns into a single empty field.
            For Each arrZeile In lisrCsvZeilen
                'Vorbelegung
                Dim strSatzart = ""
                'Zuordnung aus der .CSV nur, wenn dort auch Inhalt ist
                If arrZeile.Count > 0 Then strSatzart = arrZeile(0)

                'PSatz
                If strSatzart = "P" Then
                    ' The P object is created here, filled by PSatzParsen and added in row order
                    ' whether or not any article was found.
                    Dim DatanormZeilePSatz = New DatanormZeilePSatz
                    PSatzParsen(DatanormZeilePSatz, arrZeile)
                    lisDatanormZeilen.Add(DatanormZeilePSatz)
                End If

                'TSatz
                If strSatzart = "T" Then
                    ' A T row may produce several entries, so the subclass receives the list
                    ' itself and appends to it.
                    TSatzParsen(lisDatanormZeilen, arrZeile)
                End If

            Next

            Return lisDatanormZeilen
        End Function

        Protected MustOverride Sub PSatzParsen(pPreisAenderung As DatanormZeilePSatz, parrCsvZeile As String())
        Protected MustOverride Sub TSatzParsen(plisDatanormZeilen As List(Of IDatanormZeile), parrCsvZeile As String())
    End Class

    ''' <summary>
    ''' DATANORM 4 layout: a P row holds up to three nine-column article blocks starting at columns
    ''' 2, 11 and 20, and a T row holds up to two text lines starting at columns 4 and 7. All fields
    ''' are read by direct index, so a row shorter than the last column read throws.
    ''' </summary>
    Public Class DatanormCsvZeilenParserDN4
        Inherits DatanormCsvZeilenParserBase

        Protected Overrides Sub PSatzParsen(pPreisAenderung As DatanormZeilePSatz, parrCsvZeile As String())

            ' Column 1 is the processing flag shared by every article block of this row.
            pPreisAenderung.VerarbeitungsKz = parrCsvZeile(1).ToString

            'Zeile hat bis zu 3 Preise
            For iPreis = 1 To 3

                'Feldbezeichnung ermitteln
                Dim iStartSpalte As Integer
                Select Case iPreis
                    Case 1
                        iStartSpalte = 2
                    Case 2
                        iStartSpalte = 11
                    Case 3
                        iStartSpalte = 20
                End Select

                'ArtikelNr ermitteln, beendet die Verarbeitung
                Dim strArtikelNr = parrCsvZeile(iStartSpalte).ToString
                ' A blank article number ends the row, so later blocks are ignored even if they
                ' hold data.
                If String.IsNullOrWhiteSpace(strArtikelNr) Then
                    Exit For
                End If

                'dann Zeile parsen

                'Preis
                Dim iPreisKz As Integer
                Dim strPreisKz = parrCsvZeile(iStartSpalte + 1).ToString
                If String.IsNullOrWhiteSpace(strPreisKz) Then
                    ' A blank code becomes 0, and because an article is only added when the code
                    ' differs from Nothing (0 for Integer), a price code of 0 also drops the
                    ' block.
                    iPreisKz = Nothing
                Else
                    ' Implicit conversion from text; a non-numeric code throws here.
                    iPreisKz = strPreisKz
                End If

                'Bruttopreis
                Dim strBruttopreis = parrCsvZeile(iStartSpalte + 2).ToString
                Dim dblBruttopreis As Double?
                ' Blank or non-numeric text leaves the price empty; otherwise it is read in
                ' hundredths, e.g. "12345" becomes 123.45.
                If String.IsNullOrWhiteSpace(strBruttopreis) Or Not IsNumeric(strBruttopreis) Then
                    dblBruttopreis = Nothing
                Else
                    dblBruttopreis = CDbl(strBruttopreis) / 100
                End If

                'Rabatte
                Dim listRabatte As New List(Of DatanormZeilePSatzRabatt)
                ' Three code/value pairs follow the price at offsets 3–4, 5–6 and 7–8; for the
                ' block at column 2 the loop visits codes at 5, 7 and 9 and values at 6, 8 and 10.
                For iRabatt = iStartSpalte + 3 To iStartSpalte + 3 + 5 Step 2
                    Dim strRabattKz = parrCsvZeile(iRabatt).ToString
                    Dim strRabattValue = parrCsvZeile(iRabatt + 1).ToString

                    'Rabatt-KZ und -Wert vorhanden
                    If Not String.IsNullOrWhiteSpace(strRabattKz) Then
                        Dim pRabatt = New DatanormZeilePSatzRabatt

                        'Rabatt zuordnen
                        Select Case CInt(strRabattKz)
                            Case 0
                                pRabatt.RabattKz = RabattKz.Rabattgruppe
                                ' The group is kept as text and not converted.
                                pRabatt.RabattGruppe = strRabattValue
                            Case 1
                                pRabatt.RabattKz = RabattKz.Rabattsatz
                                pRabatt.Rabatt = CDbl(strRabattValue) / 100 'nur gültig, wenn Rabatt-Wert in Prozent, ANNAHME-->
                            Case 2
                                pRabatt.RabattKz = RabattKz.Multi
                                ' Example: "1550" gives 1.55 here, whereas codes 1 and 3 would
                                ' give 15.5.
                                pRabatt.Rabatt = CDbl(strRabattValue) / 1000 'nur gültig, wenn Rabatt-Wert in Prozent, ANNAHME-->
                            Case 3
                                pRabatt.RabattKz = RabattKz.Teuerungszuschlag
                                pRabatt.Rabatt = CDbl(strRabattValue) / 100 'nur gültig, wenn Rabatt-Wert in Prozent, ANNAHME-->
                        End Select
                        listRabatte.Add(pRabatt)
                    End If
                Next

                'Preis hinzufügen, wenn vorhanden
                If iPreisKz <> Nothing Then
                    'neuen Preis zuweisen
                    Dim pPreismitRabatten = New DatanormZeilePSatzArtikel With {.Zeile = pPreisAenderung, .ArtikelNr = strArtikelNr, .PreisKz = iPreisKz, .Preis = dblBruttopreis, .Rabatte = listRabatte}
                    'Preis hinzufügen
                    pPreisAenderung.Artikel.Add(pPreismitRabatten)
                End If

            Next

        End Sub

        ''' <summary>
        ''' Column 1 and column 2 are shared by both text lines of the row.
        ''' </summary>
        Protected Overrides Sub TSatzParsen(plisDatanormZeilen As List(Of IDatanormZeile), parrCsvZeile As String())
            Dim strVerarbeitungsKz = parrCsvZeile(1).ToString
            Dim strLangtextnummer = parrCsvZeile(2).ToString

            'Zeile hat bis zu 2 Elemente
            For iZeile = 1 To 2
                'Feldbezeichnung ermitteln
                Dim iStartSpalte As Integer
                ' Each element spans three columns: line number at the start column and text two
                ' columns later; the middle column is not read.
                Select Case iZeile
                    Case 1
                        iStartSpalte = 4
                    Case 2
                        iStartSpalte = 7
                End Select

                'Wenn kein Element dort, Element verlassen
                If String.IsNullOrEmpty(parrCsvZeile(iStartSpalte).ToString) Then
                    ' An empty first element also skips the second one.
                    Exit For
                End If

                ' A non-numeric line number throws here.
                Dim iZeilennummer = CInt(parrCsvZeile(iStartSpalte).ToString)
                ' Every text line ends in CR LF, so joining the Langtext values of consecutive
                ' entries yields separate lines.
                Dim strLangtext = parrCsvZeile(iStartSpalte + 2).ToString & vbCrLf

                ' Each element becomes its own entry carrying the same processing flag and text
                ' number.
                Dim TSatz = New DatanormZeileTSatz With {.VerarbeitungsKz = strVerarbeitungsKz, .Langtextnummer = strLangtextnummer, .Zeilennummer = iZeilennummer, .Langtext = strLangtext}
                plisDatanormZeilen.Add(TSatz)

            Next
        End Sub

    End Class

    ''' <summary>
    ''' DATANORM 5 carries one article per P record and one text line per T record:
    ''' P;Artikelnummer;Preiskennzeichen;Preiseinheit;Preis;Rabattgruppe;Rabattkennzeichen;Rabatt (three pairs);Gültig ab
    ''' T;Verarbeitungskennzeichen;Textnummer;Textart;Zeilennummer;Text
    ''' Trailing empty fields may be left off, so a missing column reads as empty.
    ''' </summary>
    Public Class DatanormCsvZeilenParserDN5
        Inherits DatanormCsvZeilenParserBase

        ''' <summary>
        ''' Returns "" for a column past the end, so short rows read as blank instead of throwing;
        ''' e.g. a three-field row gives "" for column 5.
        ''' </summary>
        Private Shared Function Feld(parrCsvZeile() As String, piSpalte As Integer) As String
            Return If(piSpalte < parrCsvZeile.Length, parrCsvZeile(piSpalte), "")
        End Function

        Protected Overrides Sub PSatzParsen(pPreisAenderung As DatanormZeilePSatz, parrCsvZeile() As String)

            ' The P record of version 5 has no processing flag: it always changes the price of an
            ' existing article.
            pPreisAenderung.VerarbeitungsKz = "A"

            'ArtikelNr ermitteln
            Dim strArtikelNr = Feld(parrCsvZeile, 1)
            ' The P object stays without an article but has already been created, so the base
            ' class still adds it.
            If String.IsNullOrWhiteSpace(strArtikelNr) Then
                Exit Sub
            End If

            'Preis
            Dim iPreisKz As Integer
            Dim strPreisKz = Feld(parrCsvZeile, 2)
            If String.IsNullOrWhiteSpace(strPreisKz) Then
                ' As in DATANORM 4, a blank code becomes 0 and then prevents the article from
                ' being added.
                iPreisKz = Nothing
            Else
                iPreisKz = strPreisKz
            End If

            'Bruttopreis in hundredths; column 3, the price unit, is not used (as in DATANORM 4)
            Dim strBruttopreis = Feld(parrCsvZeile, 4)
            Dim dblBruttopreis As Double?
            If String.IsNullOrWhiteSpace(strBruttopreis) Or Not IsNumeric(strBruttopreis) Then
                dblBruttopreis = Nothing
            Else
                dblBruttopreis = CDbl(strBruttopreis) / 100
            End If

            'Rabatte: the discount group has a column of its own, then three code/value pairs
            Dim listRabatte As New List(Of DatanormZeilePSatzRabatt)
            ' The discount group is added first, ahead of any entries from the code/value pairs.
            Dim strRabattgruppe = Feld(parrCsvZeile, 5)
            If Not String.IsNullOrWhiteSpace(strRabattgruppe) Then
                listRabatte.Add(New DatanormZeilePSatzRabatt With {.RabattKz = RabattKz.Rabattgruppe, .RabattGruppe = strRabattgruppe})
            End If
            ' Pairs sit at columns 6–7, 8–9 and 10–11; missing trailing columns read as blank and
            ' are skipped.
            For iRabatt = 6 To 10 Step 2
                Dim strRabattKz = Feld(parrCsvZeile, iRabatt)
                Dim strRabattValue = Feld(parrCsvZeile, iRabatt + 1)

                If Not String.IsNullOrWhiteSpace(strRabattKz) Then
                    Dim pRabatt = New DatanormZeilePSatzRabatt
                    ' Same code mapping and divisors as DATANORM 4; a non-numeric code throws, an
                    ' unknown one adds an empty discount.
                    Select Case CInt(strRabattKz)
                        Case 0
                            pRabatt.RabattKz = RabattKz.Rabattgruppe
                            pRabatt.RabattGruppe = strRabattValue
                        Case 1
                            pRabatt.RabattKz = RabattKz.Rabattsatz
                            pRabatt.Rabatt = CDbl(strRabattValue) / 100
                        Case 2
                            pRabatt.RabattKz = RabattKz.Multi
                            pRabatt.Rabatt = CDbl(strRabattValue) / 1000
                        Case 3
                            pRabatt.RabattKz = RabattKz.Teuerungszuschlag
                            pRabatt.Rabatt = CDbl(strRabattValue) / 100
                    End Select
                    listRabatte.Add(pRabatt)
                End If
            Next

            'Preis hinzufügen, wenn vorhanden
            If iPreisKz <> Nothing Then
                ' A version 5 row carries at most one article.
                pPreisAenderung.Artikel.Add(New DatanormZeilePSatzArtikel With {.Zeile = pPreisAenderung, .ArtikelNr = strArtikelNr, .PreisKz = iPreisKz, .Preis = dblBruttopreis, .Rabatte = listRabatte})
            End If

        End Sub

        Protected Overrides Sub TSatzParsen(plisDatanormZeilen As List(Of IDatanormZeile), parrCsvZeile() As String)

            'Wenn keine Zeilennummer dort, Satz verlassen
            Dim strZeilennummer = Feld(parrCsvZeile, 4)
            ' A row without a line number adds no entry at all.
            If String.IsNullOrEmpty(strZeilennummer) Then
                Exit Sub
            End If

            ' Column 3, the text type, is not read.
            Dim TSatz = New DatanormZeileTSatz With {.VerarbeitungsKz = Feld(parrCsvZeile, 1), .Langtextnummer = Feld(parrCsvZeile, 2), .Zeilennummer = CInt(strZeilennummer), .Langtext = Feld(parrCsvZeile, 5) & vbCrLf}
            plisDatanormZeilen.Add(TSatz)

        End Sub
    End Class

    ''' <summary>
    ''' Matching is exact on the two version strings; anything else, including Nothing, yields
    ''' Nothing.
    ''' </summary>
    Public Class DatanormCsvZeilenParserFactory

        Public Function CreateParser(pstrDatanormVersion As String) As DatanormCsvZeilenParserBase
            Dim cspDtnCsvParser As DatanormCsvZeilenParserBase = Nothing

            'Auswahl nach Version
            Select Case pstrDatanormVersion
                Case "Datanorm4"
                    cspDtnCsvParser = New DatanormCsvZeilenParserDN4
                Case "Datanorm5"
                    cspDtnCsvParser = New DatanormCsvZeilenParserDN5
            End Select

            Return cspDtnCsvParser
        End Function
    End Class
End Namespace
