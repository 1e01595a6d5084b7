' Entry point of a command-line import and export run. Main logs the start and passes the raw
' arguments to GetAppSettings. That function splits each Name=Wert argument into a
' case-insensitive dictionary, checks the values required by the given DateiFormat, Tabelle,
' AdressArt and DBType, and stores them in the shared AppSettings, including a new DataAccess.
' GetAppSettings must run first, because Main then builds a TabellenFabrik from those AppSettings
' and gets an ITabelle for Tabelle and AdressArt. Modus picks the direction: import goes from
' DateiPfad to the database, export from the database to DateiPfad. Every failure ends in a
' message dialog.
Imports Common
Imports Common.VB.Classes.Logging
Imports System.Windows

''' <summary>
''' Program has no fields of its own; GetAppSettings and Main share state only through AppSettings,
''' so whatever GetAppSettings leaves there is exactly what Main passes on.
''' </summary>
Module Program

    ''' <summary>
    ''' Uebernimmt alle Anwendungseinstellungen aus den Command-Line-Parametern.
    ''' </summary>
    Private Function GetAppSettings(ByVal pCmdLineArgs() As String) As Boolean

        ' Exit Function returns the function's implicit value, which for Boolean is False. So
        ' every early exit reports failure to Main, and only the Return after all checks yields
        ' True.
        Dim blnReturnValue As Boolean = False

        ' The Try spans the parsing and every check, so an exception thrown while setting an
        ' AppSettings or DataAccess member also ends in the Catch and yields False.
        Try

            ' strValue is reused by every TryGetValue below. Each check reads it only inside the
            ' If of a successful lookup, so the value left by an earlier key never reaches a later
            ' setting.
            Dim strValue As String = ""
            ' intValue is shared by all numeric parses. Each use reads it only right after a
            ' successful Int32.TryParse, so the number from an earlier parameter cannot carry over
            ' to a later one.
            Dim intValue As Integer = 0

            ' Nothing marks a flag that is absent or whose value is not 0 or 1.
            Dim blnValue As Nullable(Of Boolean)


            'Clean up app start parameters
            Dim dictParams As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            ' Each argument has the form Name=Wert. Keys are matched ignoring case, so
            ' "modus=export" sets Modus.
            For intIndex As Integer = 0 To pCmdLineArgs.Length - 1
                ' With no arguments at all the loop does not run, the dictionary stays empty, and
                ' the first check below reports DateiFormat as missing.
                Dim str As String = pCmdLineArgs(intIndex)
                ' Only the first "=" splits key from value, so "DateiPfad=C:\a=b.csv" yields the
                ' value "C:\a=b.csv". An argument without "=" is stored with an empty value, and
                ' the checks below then treat it as missing.
                Dim intPos As Integer = str.IndexOf("=")
                ' For "Tabelle=Buchungsstapel", IndexOf returns 7, so the key is the seven
                ' characters "Tabelle" and the value starts at index 8, giving "Buchungsstapel".
                Dim token As String = If(intPos < 0, str, str.Substring(0, intPos))
                ' An argument that starts with "=", such as "=abc", is stored under an empty key.
                ' No lookup below asks for that key, so it is ignored unless it appears twice.
                Dim value As String = If(intPos < 0, "", str.Substring(intPos + 1))
                ' Duplicate keys, compared ignoring case, make Add throw. The Catch below then
                ' shows the exception and GetAppSettings returns False. For example,
                ' "Modus=import" together with "MODUS=export" stops the run.
                dictParams.Add(token, value)
            Next


            ' **********************************************
            ' **** Dateiformat
            ' **********************************************
            AppSettings.DateiFormat = ""
            ' Resetting DateiFormat to "" first means an absent key and an empty value such as
            ' "DateiFormat=" end the same way, with the "fehlt" message below.
            If dictParams.TryGetValue("DateiFormat", strValue) Then
                AppSettings.DateiFormat = strValue
            End If

            ' DateiFormat is checked first because the DATEV branch below depends on it.
            If String.IsNullOrEmpty(AppSettings.DateiFormat) Then
                ' Each check shows one dialog and leaves at once, so a single run reports only the
                ' first missing or wrong parameter, in the order the checks appear here.
                VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DateiFormat' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Function
            End If

            ' Test auf bekannte Dateiformate
            If Not AppSettings.BekannteDateiFormate.Contains(AppSettings.DateiFormat) Then
                ' This message appears when the given text is not found in BekannteDateiFormate.
                ' Whether that lookup ignores case depends on that collection, unlike the
                ' dictionary keys above.
                VB.Dialogs.CdMsgBox.ShowMsg("Unbekanntes Dateiformat:" & AppSettings.DateiFormat, "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Function
            End If

            ' **********************************************
            ' **** DateiPfad
            ' **********************************************
            AppSettings.DateiPfad = ""
            ' DateiPfad is only checked for being non-empty here. Main later uses it as the file
            ' to read on import or to write on export.
            If dictParams.TryGetValue("DateiPfad", strValue) Then
                AppSettings.DateiPfad = strValue
            End If

            If String.IsNullOrEmpty(AppSettings.DateiPfad) Then
                VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DateiPfad' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Function
            End If

            ' **********************************************
            ' **** Modus
            ' **********************************************
            AppSettings.Modus = ""
            If dictParams.TryGetValue("Modus", strValue) Then
                AppSettings.Modus = strValue
            End If

            ' The order of the checks decides which message is shown. For example, with both
            ' DateiPfad and Modus absent, only the DateiPfad message appears.
            If String.IsNullOrEmpty(AppSettings.Modus) Then
                VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Modus' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Function
            End If

            ' **********************************************
            ' **** Tabelle
            ' **********************************************
            AppSettings.Tabelle = ""
            ' Tabelle chooses the branches below, always compared in upper case: every value
            ' except ZAHLUNGSBEDINGUNGEN needs the customer flags and range, and
            ' DEBITOREN/KREDITOREN and BUCHUNGSSTAPEL each add their own parameters. So
            ' "Buchungsstapel" and "BUCHUNGSSTAPEL" behave the same.
            If dictParams.TryGetValue("Tabelle", strValue) Then
                AppSettings.Tabelle = strValue
            End If

            If String.IsNullOrEmpty(AppSettings.Tabelle) Then
                VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Tabelle' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                Exit Function
            End If

            ' Only when format is datev
            If UCase(AppSettings.DateiFormat).StartsWith("DATEV_") Then

                ' **********************************************
                ' **** BeraterNr
                ' **********************************************
                AppSettings.BeraterNr = ""
                ' This block runs only when the upper-cased format starts with DATEV_, so
                ' "datev_xyz" qualifies. For other formats, BeraterNr, MandantenNr, WJ_Beginn and
                ' Sachkontenlaenge are not assigned by this call, yet Main still passes them to
                ' the factory.
                If dictParams.TryGetValue("BeraterNr", strValue) Then
                    AppSettings.BeraterNr = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.BeraterNr) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'BeraterNr' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** MandantenNr
                ' **********************************************
                AppSettings.MandantenNr = ""
                ' MandantenNr, like BeraterNr, stays a string; any non-empty text passes, digits
                ' or not.
                If dictParams.TryGetValue("MandantenNr", strValue) Then
                    AppSettings.MandantenNr = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.MandantenNr) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'MandantenNr' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** WJ_Beginn
                ' **********************************************
                AppSettings.WJ_Beginn = ""
                ' WJ_Beginn is only checked for being non-empty and is passed on as text; no date
                ' format is enforced here.
                If dictParams.TryGetValue("WJ_Beginn", strValue) Then
                    AppSettings.WJ_Beginn = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.WJ_Beginn) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'WJ_Beginn' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** Sachkontenlänge
                ' **********************************************
                AppSettings.Sachkontenlaenge = 0
                ' Sachkontenlaenge is optional. When absent it stays 0 without a message. When
                ' present it must parse to a positive integer; "abc" or "0" show the "fehlt"
                ' message.
                If dictParams.TryGetValue("Sachkontenlaenge", strValue) Then
                    ' "Sachkontenlaenge=4" sets 4 and passes. "-3" parses but fails the check
                    ' below. Because the setting was reset to 0, a text that does not parse also
                    ' fails that check.
                    If Int32.TryParse(strValue, intValue) Then
                        AppSettings.Sachkontenlaenge = intValue
                    End If
                    If AppSettings.Sachkontenlaenge <= 0 Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Sachkontenlaenge' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If
                End If

            End If

            ' **********************************************
            ' **** KundenNrNachSachkonto (außer Zahlungsbedingungen)
            ' **********************************************
            If UCase(AppSettings.Tabelle) <> "ZAHLUNGSBEDINGUNGEN" Then

                ' blnValue has to be reset before each flag. Otherwise the value left from the
                ' previous flag would pass the IsNothing check for a missing one.
                blnValue = Nothing
                ' For Tabelle ZAHLUNGSBEDINGUNGEN in any letter case this whole block is skipped:
                ' neither flag is required and the KundenNr range is not assigned.
                If dictParams.TryGetValue("KundenNrNachSachkonto", strValue) Then
                    ' Int32.TryParse accepts surrounding whitespace, a sign and leading zeros, so
                    ' "01" or "+1" mean True. "2", "true" or an empty value leave blnValue
                    ' Nothing, and the check below ends with the message.
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        ' The setting is written whenever the text parses as a number, even if
                        ' that number is neither 0 nor 1. In that case blnValue is still Nothing
                        ' and the check below stops the run.
                        AppSettings.KundenNrNachSachkonto = blnValue
                    End If
                End If

                ' IsNothing is True for a Nullable(Of Boolean) without a value. An explicit 0
                ' therefore passes as False; only an absent or unparsable flag ends here.
                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'KundenNrNachSachkonto' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** KundenNrSachkontoAuffuellen (außer Zahlungsbedingungen)
                ' **********************************************
                blnValue = Nothing
                If dictParams.TryGetValue("KundenNrSachkontoAuffuellen", strValue) Then
                    ' Same 0/1 rule as above. For example, "KundenNrSachkontoAuffuellen=0" sets
                    ' False and passes.
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.KundenNrSachkontoAuffuellen = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'KundenNrSachkontoAuffuellen' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** KundenNrVon (außer Zahlungsbedingungen)
                ' **********************************************
                AppSettings.KundenNrVon = ""
                ' A given bound is kept exactly as typed. For example, "KundenNrVon=123" stays
                ' "123" and is not padded to the seven digits of the default.
                If dictParams.TryGetValue("KundenNrVon", strValue) Then
                    AppSettings.KundenNrVon = strValue
                End If
                If String.IsNullOrEmpty(AppSettings.KundenNrVon) Then
                    ' Without KundenNrVon and KundenNrBis the range spans "0000000" to "9999999".
                    ' The bounds stay strings and are not checked for digits or order.
                    AppSettings.KundenNrVon = "0000000"
                End If

                ' **********************************************
                ' **** KundenNrBis (außer Zahlungsbedingungen)
                ' **********************************************
                AppSettings.KundenNrBis = ""
                If dictParams.TryGetValue("KundenNrBis", strValue) Then
                    AppSettings.KundenNrBis = strValue
                End If
                If String.IsNullOrEmpty(AppSettings.KundenNrBis) Then
                    ' An explicit but empty "KundenNrBis=" also falls back to this upper bound,
                    ' just as an absent one does.
                    AppSettings.KundenNrBis = "9999999"
                End If

            End If

            ' -------------------------------------------------------------------------------------------

            ' **********************************************
            ' **** DEBITOREN/KREDITOREN
            ' **********************************************
            If UCase(AppSettings.Tabelle) = "DEBITOREN/KREDITOREN" Then

                ' AdressArt only has to be non-empty here. Its upper-cased value is later compared
                ' with LIEFERANT (and KUNDE in BUCHUNGSSTAPEL); any other value passes but enables
                ' neither sub-branch.
                AppSettings.AdressArt = ""
                If dictParams.TryGetValue("AdressArt", strValue) Then
                    AppSettings.AdressArt = strValue
                End If
                If String.IsNullOrEmpty(AppSettings.AdressArt) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'AdressArt' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** NurGeänderteAdressenAusgeben
                ' **********************************************
                blnValue = Nothing
                ' The command-line name AdressenNurGeänderte differs from the setting name
                ' NurGeänderteAdressenAusgeben.
                If dictParams.TryGetValue("AdressenNurGeänderte", strValue) Then
                    ' Same 0/1 parsing as the other flags. The result also controls whether
                    ' LetztesExportDatum is required just below.
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.NurGeänderteAdressenAusgeben = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'AdressenNurGeänderte' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' LetztesExportDatum is required only when just changed addresses are exported. It
                ' is passed on as text and not parsed as a date here.
                If AppSettings.NurGeänderteAdressenAusgeben Then

                    ' **********************************************
                    ' **** LetztesExportDatum
                    ' **********************************************
                    AppSettings.LetztesExportDatum = ""
                    ' When AdressenNurGeänderte is 0, LetztesExportDatum is not assigned by this
                    ' call, and Main passes whatever AppSettings already holds.
                    If dictParams.TryGetValue("LetztesExportDatum", strValue) Then
                        AppSettings.LetztesExportDatum = strValue
                    End If

                    If String.IsNullOrEmpty(AppSettings.LetztesExportDatum) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'LetztesExportDatum' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                End If

                ' **********************************************
                ' **** GegenkontoStattLieferantenNr (nur bei Lieferant)
                ' **********************************************
                If UCase(AppSettings.AdressArt) = "LIEFERANT" Then
                    ' Only one of the DEBITOREN/KREDITOREN and BUCHUNGSSTAPEL branches can match,
                    ' so GegenkontoStattLieferantenNr is read at most once per run, here or in the
                    ' BUCHUNGSSTAPEL branch.
                    blnValue = Nothing
                    If dictParams.TryGetValue("GegenkontoStattLieferantenNr", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.GegenkontoStattLieferantenNr = blnValue
                        End If
                    End If
                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'GegenkontoStattLieferantenNr' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If
                End If

            End If

            ' **********************************************
            ' **** BUCHUNGSSTAPEL
            ' **********************************************
            If UCase(AppSettings.Tabelle) = "BUCHUNGSSTAPEL" Then

                ' AdressArt is required for both DEBITOREN/KREDITOREN and BUCHUNGSSTAPEL. Each
                ' branch reads it because only one Tabelle value can match.
                AppSettings.AdressArt = ""
                If dictParams.TryGetValue("AdressArt", strValue) Then
                    AppSettings.AdressArt = strValue
                End If
                If String.IsNullOrEmpty(AppSettings.AdressArt) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'AdressArt' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** Datum_von
                ' **********************************************
                AppSettings.Datum_von = ""
                ' The command-line names DatumVon and DatumBis map to Datum_von and Datum_bis.
                ' Both stay unparsed strings; only a non-empty value is checked.
                If dictParams.TryGetValue("DatumVon", strValue) Then
                    AppSettings.Datum_von = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.Datum_von) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DatumVon' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** Datum_bis
                ' **********************************************
                AppSettings.Datum_bis = ""
                If dictParams.TryGetValue("DatumBis", strValue) Then
                    AppSettings.Datum_bis = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.Datum_bis) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DatumBis' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** WKZ
                ' **********************************************
                AppSettings.WKZ = ""
                ' The currency code is taken as typed, without case change or any check against a
                ' list, so "WKZ=usd" stays "usd".
                If dictParams.TryGetValue("WKZ", strValue) Then
                    AppSettings.WKZ = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.WKZ) Then
                    ' The currency code defaults to EUR when the parameter is absent or empty.
                    AppSettings.WKZ = "EUR"
                End If

                ' **********************************************
                ' **** StandardBankkonto
                ' **********************************************
                AppSettings.StandardBankkonto = ""
                ' The key is spelled StandardBankKonto here and StandardBankkonto in the setting
                ' name. The lookup ignores case, so either spelling on the command line matches.
                If dictParams.TryGetValue("StandardBankKonto", strValue) Then
                    AppSettings.StandardBankkonto = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.StandardBankkonto) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'StandardBankKonto' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' ****  BezeichnungBuchungsstapel (Optional)
                ' **********************************************
                AppSettings.BezeichnungBuchungsstapel = ""
                ' This description is optional; an absent or empty value ends as an empty string.
                If dictParams.TryGetValue("BezBuchungsstapel", strValue) Then
                    AppSettings.BezeichnungBuchungsstapel = strValue
                End If
                If String.IsNullOrEmpty(AppSettings.BezeichnungBuchungsstapel) Then
                    AppSettings.BezeichnungBuchungsstapel = ""
                End If

                ' **********************************************
                ' **** Kostenstelle1
                ' **********************************************
                AppSettings.Kostenstelle1 = ""
                ' Kostenstelle1, Kostenstelle2 and Buchungstext are likewise optional and default
                ' to an empty string.
                If dictParams.TryGetValue("Kostenstelle1", strValue) Then
                    AppSettings.Kostenstelle1 = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.Kostenstelle1) Then
                    AppSettings.Kostenstelle1 = ""
                End If

                ' **********************************************
                ' **** Kostenstelle2
                ' **********************************************
                AppSettings.Kostenstelle2 = ""
                If dictParams.TryGetValue("Kostenstelle2", strValue) Then
                    AppSettings.Kostenstelle2 = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.Kostenstelle2) Then
                    AppSettings.Kostenstelle2 = ""
                End If

                ' **********************************************
                ' **** Buchungstext
                ' **********************************************
                AppSettings.Buchungstext = ""
                If dictParams.TryGetValue("Buchungstext", strValue) Then
                    AppSettings.Buchungstext = strValue
                End If

                If String.IsNullOrEmpty(AppSettings.Buchungstext) Then
                    AppSettings.Buchungstext = ""
                End If


                ' **********************************************
                ' **** ZahlungExportieren
                ' **********************************************
                blnValue = Nothing
                ' The six flags from here to Festschreibung are required for every BUCHUNGSSTAPEL
                ' run, whatever AdressArt holds. They are checked in this order, and the first one
                ' missing or not 0/1 stops the run.
                If dictParams.TryGetValue("ZahlungExportieren", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.ZahlungExportieren = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'ZahlungExportieren' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** GutschriftExportieren
                ' **********************************************
                blnValue = Nothing
                ' For example, "GutschriftExportieren=1" sets True; "GutschriftExportieren=yes"
                ' does not parse and leads to the message below.
                If dictParams.TryGetValue("GutschriftExportieren", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.GutschriftExportieren = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'GutschriftExportieren' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** ZahlungKontoGegenkontoTauschen
                ' **********************************************
                blnValue = Nothing
                ' Same pattern as the flags above: the value must parse to exactly 0 or 1.
                If dictParams.TryGetValue("ZahlungKontoGegenkontoTauschen", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.ZahlungKontoGegenkontoTauschen = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'ZahlungKontoGegenkontoTauschen' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** RechGutschriftKontoGegenkontoTauschen
                ' **********************************************
                blnValue = Nothing
                ' Same 0/1 rule; an empty value, as in "RechGutschriftKontoGegenkontoTauschen=",
                ' does not parse and fails.
                If dictParams.TryGetValue("RechGutschriftKontoGegenkontoTauschen", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.RechGutschriftKontoGegenkontoTauschen = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'RechGutschriftKontoGegenkontoTauschen' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** MitBelegen
                ' **********************************************
                blnValue = Nothing
                ' Same 0/1 rule. "MitBelegen= 1" also passes, because the parser allows
                ' surrounding whitespace.
                If dictParams.TryGetValue("MitBelegen", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.MitBelegen = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'MitBelegen' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** Festschreibung
                ' **********************************************
                blnValue = Nothing
                ' Festschreibung is the last flag that every BUCHUNGSSTAPEL run requires; the ones
                ' that follow depend on AdressArt.
                If dictParams.TryGetValue("Festschreibung", strValue) Then
                    If Int32.TryParse(strValue, intValue) Then
                        If intValue = 0 Then blnValue = False
                        If intValue = 1 Then blnValue = True
                        AppSettings.Festschreibung = blnValue
                    End If
                End If

                If IsNothing(blnValue) Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Festschreibung' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' -------------------------------------------------------------------

                ' **********************************************
                ' **** BeiSchlussRechnungNurRestbetrag
                ' **********************************************
                If UCase(AppSettings.AdressArt) = "KUNDE" Then

                    ' These four flags are required only when AdressArt upper-cases to KUNDE, so
                    ' "Kunde" qualifies. For LIEFERANT or any other AdressArt they are not
                    ' assigned by this call.
                    blnValue = Nothing
                    If dictParams.TryGetValue("BeiSchlussRechnungNurRestbetrag", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.BeiSchlussRechnungNurRestbetrag = blnValue
                        End If
                    End If

                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'BeiSchlussRechnungNurRestbetrag' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                    ' BuchungstypUebergabe is a 0/1 flag like the others and is passed to the
                    ' factory as given.
                    blnValue = Nothing
                    If dictParams.TryGetValue("BuchungstypUebergabe", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.BuchungstypUebergabe = blnValue
                        End If
                    End If

                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'BuchungstypUebergabe' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                    ' Same 0/1 rule for AusgabeBemerkung; the key must appear even when the value
                    ' is 0.
                    blnValue = Nothing
                    If dictParams.TryGetValue("AusgabeBemerkung", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.AusgabeBemerkung = blnValue
                        End If
                    End If

                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'AusgabeBemerkung' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                    ' **********************************************
                    ' **** BeiZahlungTRKundenkontoStattErloese
                    ' **********************************************

                    blnValue = Nothing
                    ' The last KUNDE flag; passing this check completes the customer-specific part
                    ' of BUCHUNGSSTAPEL.
                    If dictParams.TryGetValue("BeiZahlungTRKundenkontoStattErloese", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.BeiZahlungTRKundenkontoStattErloese = blnValue
                        End If
                    End If

                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'BeiZahlungTRKundenkontoStattErloese' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                End If

                ' -------------------------------------------------------------------

                ' **********************************************
                ' **** Gegenkonto (nur bei Lieferant)
                ' **********************************************
                If UCase(AppSettings.AdressArt) = "LIEFERANT" Then

                    ' The same key and setting as in the DEBITOREN/KREDITOREN branch, under the
                    ' same rule: for a LIEFERANT the flag must be 0 or 1.
                    blnValue = Nothing
                    If dictParams.TryGetValue("GegenkontoStattLieferantenNr", strValue) Then
                        If Int32.TryParse(strValue, intValue) Then
                            If intValue = 0 Then blnValue = False
                            If intValue = 1 Then blnValue = True
                            AppSettings.GegenkontoStattLieferantenNr = blnValue
                        End If
                    End If

                    If IsNothing(blnValue) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'GegenkontoStattLieferantenNr' fehlt oder falsches Format.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                End If

            End If

            ' DataAccess is created only after all table and format checks have passed. An earlier
            ' exit leaves AppSettings.DataAccess unassigned by this call.
            AppSettings.DataAccess = New VB.Classes.DataAccess()

            ' The new object is already stored in AppSettings.DataAccess before its members are
            ' checked. A failure inside this block leaves a partly filled object there, but Main
            ' stops anyway because the result is False.
            With AppSettings.DataAccess

                ' **********************************************
                ' **** FirmenNr
                ' **********************************************
                .FirmenNr = 0
                ' FirmenNr must be a positive integer. A non-numeric value is reported as missing,
                ' just like an absent one.
                If dictParams.TryGetValue("FirmenNr", strValue) Then
                    ' "FirmenNr=007" parses to 7 and passes. "-1" or "0" parse but fail the
                    ' positive check below.
                    If Int32.TryParse(strValue, intValue) Then
                        .FirmenNr = intValue
                    End If
                End If

                If .FirmenNr <= 0 Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'FirmenNr' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' **********************************************
                ' **** DBType
                ' **********************************************
                .DBType = VB.Classes.DataAccess.EnumDBType.Undefined
                If dictParams.TryGetValue("DBType", strValue) Then
                    ' DBType is matched against sql and jet ignoring case. Any other value leaves
                    ' it Undefined, and the run stops with the message below.
                    Select Case strValue.ToLower
                        ' Lower-casing first means "SQL", "Sql" and "sql" all select
                        ' EnumDBType.SQL.
                        Case "sql"
                            .DBType = VB.Classes.DataAccess.EnumDBType.SQL
                        Case "jet"
                            .DBType = VB.Classes.DataAccess.EnumDBType.JET
                    End Select
                End If

                ' Undefined is set just before the lookup, so this check catches both an absent
                ' DBType and any value other than sql or jet.
                If .DBType = VB.Classes.DataAccess.EnumDBType.Undefined Then
                    VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DBType' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Function
                End If

                ' Only the fields for the chosen database type are read and checked.
                If (.DBType = VB.Classes.DataAccess.EnumDBType.JET) Then

                    ' **********************************************
                    ' **** DatabasePath
                    ' **********************************************
                    .DatabasePath = ""
                    ' For JET the database location comes from the parameter VelvelorDataDir.
                    If dictParams.TryGetValue("VelvelorDataDir", strValue) Then .DatabasePath = strValue
                    ' For JET only the data directory is required; Server, User and Password are
                    ' not assigned by this call.
                    If String.IsNullOrEmpty(.DatabasePath) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'VelvelorDataDir' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                ' For SQL, a server and a user are required; the password below is the only
                ' optional connection value.
                ElseIf .DBType = VB.Classes.DataAccess.EnumDBType.SQL Then

                    ' **********************************************
                    ' **** Server
                    ' **********************************************
                    .Server = ""
                    ' The server text is stored as given; only a non-empty value is checked.
                    If dictParams.TryGetValue("SQLServer", strValue) Then .Server = strValue
                    If String.IsNullOrEmpty(.Server) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'SQLServer' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                    ' **********************************************
                    ' **** User
                    ' **********************************************
                    .User = ""
                    ' As with the server, any non-empty SQLUser text passes.
                    If dictParams.TryGetValue("SQLUser", strValue) Then .User = strValue
                    If String.IsNullOrEmpty(.User) Then
                        VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'SQLUser' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                        Exit Function
                    End If

                    ' **********************************************
                    ' **** SQLPassword
                    ' **********************************************
                    .Password = ""
                    ' SQLPassword is optional, so an empty password passes.
                    If dictParams.TryGetValue("SQLPassword", strValue) Then .Password = strValue

                End If

            End With


            ' This line is reached only when every check for the chosen table, address type,
            ' format and database type has passed.
            blnReturnValue = True

            ' Returning here skips the Catch, so True reaches Main only when no exception occurred
            ' anywhere above.
            Return blnReturnValue

        Catch ex As Exception
            ' Any exception, including one from a duplicate parameter, is shown here, and the
            ' function then returns False.
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Exit Function
        End Try

        Return blnReturnValue

    End Function

    ''' <summary>
    ''' The message dialogs use WPF types, which must run on an STA thread.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal args() As String)

        ' Logging, validation, factory, table creation and the read/write calls all share this one
        ' Try, so an exception from any of them ends in the error dialog below.
        Try

            ' The start entry is written at Verbose level before any argument is checked, so it is
            ' logged even for runs that stop at validation.
            Logger.WriteEntry("Programm-Start.", TraceEventType.Verbose, "")

            ' A False result means a message has already been shown, so Main ends without further
            ' output.
            If Not GetAppSettings(args) Then Exit Sub

            ' The factory receives every setting, including ones this run never assigned because
            ' the table, address type or format did not require them.
            Dim objTabellenFabrik As New Classes.TabellenFabrik(
                         AppSettings.DataAccess,
                         AppSettings.DateiFormat,
                         AppSettings.BeraterNr,
                         AppSettings.MandantenNr,
                         AppSettings.WJ_Beginn,
                         AppSettings.Sachkontenlaenge,
                         AppSettings.KundenNrNachSachkonto,
                         AppSettings.KundenNrVon,
                         AppSettings.KundenNrBis,
                         AppSettings.Datum_von,
                         AppSettings.Datum_bis,
                         AppSettings.BezeichnungBuchungsstapel,
                         AppSettings.Kostenstelle1,
                         AppSettings.Kostenstelle2,
                         AppSettings.Buchungstext,
                         AppSettings.ZahlungExportieren,
                         AppSettings.GutschriftExportieren,
                         AppSettings.ZahlungKontoGegenkontoTauschen,
                         AppSettings.RechGutschriftKontoGegenkontoTauschen,
                         AppSettings.BeiSchlussRechnungNurRestbetrag,
                         AppSettings.GegenkontoStattLieferantenNr,
                         AppSettings.StandardBankkonto,
                         AppSettings.KundenNrSachkontoAuffuellen,
                         AppSettings.BuchungstypUebergabe,
                         AppSettings.NurGeänderteAdressenAusgeben,
                         AppSettings.LetztesExportDatum,
                         AppSettings.MitBelegen,
                         AppSettings.Festschreibung,
                         AppSettings.AusgabeBemerkung,
                         AppSettings.BeiZahlungTRKundenkontoStattErloese
                     )

            ' AdressArt is only assigned for DEBITOREN/KREDITOREN and BUCHUNGSSTAPEL.
            Dim objTabelle As Interfaces.ITabelle = objTabellenFabrik.TabelleErstellen(
                        AppSettings.Tabelle,
                        AppSettings.AdressArt
                    )

            ' Modus is compared in lower case. GetAppSettings only checks that Modus is non-empty,
            ' so only import and export start any work.
            Select Case LCase(AppSettings.Modus)
                Case "import"
                    ' Import reads the whole file before writing to the database, and export reads
                    ' the database before writing the file.
                    objTabelle.AusDateiLesen(AppSettings.DateiPfad)
                    ' InDBSchreiben takes no arguments and works on what AusDateiLesen left in
                    ' objTabelle, so the two calls must stay in this order.
                    objTabelle.InDBSchreiben()
                Case "export"
                    ' Likewise, InDateiSchreiben writes what AusDBLesen loaded, so the read must
                    ' come first.
                    objTabelle.AusDBLesen()
                    objTabelle.InDateiSchreiben(AppSettings.DateiPfad)
            End Select


        Catch ex As Exception
            ' Errors end in a dialog only. Sub Main returns normally, so the process exit code is
            ' 0 in either case.
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Exit Sub
        End Try

    End Sub

End Module
