' Each public method handles one kind of archive entry and fixes its DMS category ID and category
' folder name, then hands off to DateiEinfuegen; the call list is the one exception and goes
' straight to Hinzufuegen. DateiEinfuegen applies ImZeitraum, takes the order key from
' AuftragKeyAusPfad and the DMS folder from the path, checks DokumentSuche for a duplicate and
' then calls Hinzufuegen. Hinzufuegen alone calls DokumentHinzufuegen, and it alone writes the
' "Importiert" log entry. Read errors from DataService, DokumentSuche or the DMS LastError become
' exceptions. Missing picture notes, failed PDF conversions and booking updates are only logged.
Imports System.IO
Imports Common.VB.Classes
Imports Dokumentenmanagement.API

Namespace Classes
''' <summary>
''' Übernimmt die Einträge des alten Datei-Archivs (Dokumente\&lt;Bereich&gt;\&lt;AdrNr&gt;\[Projekt|Reparatur\&lt;Nr&gt;\]&lt;Kategorie-Ordner&gt;)
''' in das DMS: je Art eine Methode, die eine Datei (bzw. die Anrufliste einer Adresse) in ihre DMS-Kategorie ablegt.
''' Dateien außerhalb des Übernahme-Zeitraums und Dokumente, die das DMS schon hat, werden übersprungen; ein Fehler des
''' DMS wird als Exception weitergegeben (frmStart bricht dann mit "Fehler-Abbruch" ab).
''' </summary>
Public Class DokumentImportierer

    ''' <summary>
    ''' Imports the calls of one address as text-only documents in category I51, one DMS document
    ''' per call that the DMS does not already hold.
    ''' </summary>
    Public Shared Sub AnruflisteEinfuegen(pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement,
                                          pdatAb As Date?, pdatBis As Date?, pProgressVM As ProgressViewModel)
        Dim strErrMsg As String = ""
        ' The date range is handed to the query here, so ImZeitraum plays no part for calls.
        Dim lstAnrufe = DataService.GetListAnrufliste(pDA, pstrAdressNr, pstrAdressArt, pdatAb, pdatBis, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception("Die Anrufliste konnte nicht gelesen werden." & vbCrLf & strErrMsg)

        ' One search object is reused for every call of the address.
        Dim objSuche As New DokumentSuche(pDokuMan)
        For Each objAnruf In lstAnrufe
            pProgressVM.ProgressMsg1 = $"Anrufliste: {objAnruf.Titel}"
            '' Telefonnotizen sind reine Text-Dokumente: Titel → Bezeichnung, Notiz → Beschreibung
            Dim strAuftragKey As String = If(Not String.IsNullOrEmpty(objAnruf.ProjektNr), "P" & objAnruf.ProjektNr, If(Not String.IsNullOrEmpty(objAnruf.ReparaturNr), "R" & objAnruf.ReparaturNr, ""))
            ' A call without a date is dated with the current time, and the same value is used for
            ' the duplicate search and the insert.
            Dim datErstelltAm As Date = If(objAnruf.Datum, Date.Now)
            ' A hit means the same text document already exists for this firm, order and address,
            ' so the call is skipped; the search error is only checked when nothing was found.
            If Not IsNothing(objSuche.NurTextDokumentSuchen(pDA.FirmenNr, "I51", strAuftragKey, pstrAdressArt & pstrAdressNr, objAnruf.Titel, objAnruf.TelefonNummer,
                                                            objAnruf.Notiz, objAnruf.Benutzer, datErstelltAm, strErrMsg)) Then Continue For
            If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(strErrMsg)
            ' An empty path makes this a document without a file; Hinzufuegen then logs the title
            ' instead of a path.
            Hinzufuegen(pDokuMan, pDA.FirmenNr, "", "I51", objAnruf.Titel, objAnruf.TelefonNummer, objAnruf.Notiz, strAuftragKey, pstrAdressNr, pstrAdressArt,
                        objAnruf.Benutzer, datErstelltAm, "")
        Next
    End Sub

    Public Shared Sub BautagebuchEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I57", "Bautagebücher", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    ''' <summary>
    ''' Bilder bekommen die Notiz, die Velvelor zum Bild gespeichert hat, als Bezeichnung (den Volltext liest das DMS aus der Datei).
    ''' </summary>
    Public Shared Sub BilderEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        Dim strErrMsg As String = ""
        ' The note is looked up by file path, order key and address art plus number; if it cannot
        ' be read, the picture is still imported with a warning.
        Dim strNotiz As String = DataService.GetBildNotiz(pDA, pstrPfad, AuftragKeyAusPfad(pstrPfad), pstrAdressArt & pstrAdressNr, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then Protokoll.WriteEntry("Bild-Notiz nicht gelesen: " & pstrPfad & vbCrLf & strErrMsg, TraceEventType.Warning)
        ' A non-empty note becomes the Bezeichnung; an empty one falls back to the file name in
        ' DateiEinfuegen.
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I54", "Bilder", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen, strNotiz)
    End Sub

    Public Shared Sub BriefeEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I56", "Briefe", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    Public Shared Sub DokuAppEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I60", "DokuApp", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    ''' <summary>
    ''' Eigene WinArchiv-Kategorie: die DMS-Hauptkategorie gleichen Namens, die beim ersten Dokument angelegt wird
    ''' (mit der Bezeichnung als ID).
    ''' </summary>
    Public Shared Sub DokumentEigeneKategorieEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pstrBezeichnung As String, pstrIconPath As String,
                                                       pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        ' Existing categories are matched by Bezeichnung, ignoring case, and the existing
        ' KategorieID is used even if it differs from the name.
        Dim objKategorie = pDokuMan.GetAlleKategorien().FirstOrDefault(Function(k) String.Equals(k.Bezeichnung, pstrBezeichnung, StringComparison.OrdinalIgnoreCase))
        Dim strKategorieID As String = objKategorie?.KategorieID
        If IsNothing(objKategorie) Then
            ' A new category gets the Bezeichnung as both ID and name, and the icon only if that
            ' file exists.
            pDokuMan.HauptkategorieSpeichern(pstrBezeichnung, pstrBezeichnung, False, If(File.Exists(pstrIconPath), pstrIconPath, ""), False, False)
            If Not String.IsNullOrEmpty(pDokuMan.LastError) Then Throw New Exception(pDokuMan.LastError)
            ' This only runs when no category matched, so later files find the new category and do
            ' not create it again.
            strKategorieID = pstrBezeichnung
        End If
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, strKategorieID, pstrBezeichnung, pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    Public Shared Sub EMailEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I55", "EMail", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    ''' <summary>
    ''' Liefert "P" bzw. "R" und die Nummer des Ordners unter "\Projekt\" bzw. "\Reparatur\", z.B.
    ''' "...\Kunden\10001\Projekt\1000\Bilder\a.jpg" → "P1000"; "" wenn der Pfad keinen solchen Ordner hat.
    ''' </summary>
    Public Shared Function GetRepPrjNrFromPath(pstrPfad As String, pbolProjekt As Boolean) As String
        Dim strOrdner As String = If(pbolProjekt, "\Projekt\", "\Reparatur\")
        ' Only the first occurrence of the folder counts, matched without regard to case.
        Dim intPos As Integer = pstrPfad.IndexOf(strOrdner, StringComparison.OrdinalIgnoreCase)
        If intPos < 0 Then Return ""
        Dim strRest As String = pstrPfad.Substring(intPos + strOrdner.Length)
        ' A path that ends right after the folder name, with no further backslash, has no number
        ' folder, e.g. "...\Projekt\1000" gives "".
        If strRest.IndexOf("\"c) < 0 Then Return ""
        Return If(pbolProjekt, "P", "R") & strRest.Substring(0, strRest.IndexOf("\"c))
    End Function

    ''' <summary>
    ''' Eingangsrechnungen eines Lieferanten; mit OP-Lizenz bekommt die OP-Buchung, deren Dokument diese Datei ist
    ''' (Pfad unter dem Dokumente-Pfad), die GUID des DMS-Dokuments.
    ''' </summary>
    Public Shared Sub LieferantenRechnungEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pstrOrdnerName As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement,
                                                   pdatAb As Date?, pdatBis As Date?, pstrDokuPfad As String, pbolOPLizenziert As Boolean, pblnOrdnerAnlegen As Boolean)
        ' An empty GUID means the file was outside the range or already in the DMS, so no booking
        ' is touched.
        Dim strGUID As String = DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I65", pstrOrdnerName, pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
        If String.IsNullOrEmpty(strGUID) Or Not pbolOPLizenziert Then Return

        Dim strErrMsg As String = ""
        ' The booking stores the path relative to the Dokumente path: with "D:\Doku\" and
        ' "D:\Doku\Lieferanten\R1.pdf" the lookup uses "Lieferanten\R1.pdf"; other paths are used
        ' in full.
        Dim strDokument As String = If(pstrPfad.StartsWith(pstrDokuPfad, StringComparison.OrdinalIgnoreCase), pstrPfad.Substring(pstrDokuPfad.Length), pstrPfad)
        Dim objBuchung = DataService.GetBuchungLieferantByDokument(strDokument, pDA, strErrMsg)
        ' Errors from the lookup or the update are only logged as a warning, so the import goes
        ' on.
        If Not IsNothing(objBuchung) Then DataService.SetGUIDInBuchungLieferanten(objBuchung, strGUID, pDA, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then Protokoll.WriteEntry("OP-Buchung zu " & pstrPfad & ": " & strErrMsg, TraceEventType.Warning)
    End Sub

    Public Shared Sub NotizEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I50", "Journal", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    ''' <summary>
    ''' Mahnungen liegen als List &amp; Label-Dateien vor: sie werden mit dem LLToPDFConverter zu PDF und so abgelegt.
    ''' </summary>
    Public Shared Sub OPMahnungLLDateiEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        ' The range is checked on the original file here, because the temporary PDF has a new
        ' write time.
        If Not ImZeitraum(pstrPfad, pdatAb, pdatBis) Then Return
        ' The PDF is written to the temp folder under the original base name, so "M4711.lst"
        ' becomes "M4711.pdf" and is imported as "M4711".
        Dim strPdfPfad As String = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(pstrPfad) & ".pdf")
        Dim strErrMsg As String = ""
        ' A failed conversion is logged and the dunning letter is skipped without an exception.
        If Not LLFileConverter.ConvertLLToPDFFile(pstrPfad, strPdfPfad, strErrMsg) Then
            Protokoll.WriteEntry("Mahnung nicht umgewandelt: " & pstrPfad & vbCrLf & strErrMsg, TraceEventType.Error)
            Return
        End If
        Try
            ' The dates are Nothing because the range was already checked; the original path
            ' supplies the order key, the DMS folder and the creation date, while the PDF is
            ' uploaded.
            DateiEinfuegen(strPdfPfad, pstrAdressNr, pstrAdressArt, "I53", "Mahnungen", pDA, pDokuMan, Nothing, Nothing, pblnOrdnerAnlegen, pstrOriginalPfad:=pstrPfad)
        Finally
            ' The temporary PDF is deleted even when DateiEinfuegen throws.
            FileHelper.DeleteFile(strPdfPfad)
        End Try
    End Sub

    Public Shared Sub PreviewDateiEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pbolOPLizenziert As Boolean)
        ' Preview files never create DMS folders.
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I00", "Preview", pDA, pDokuMan, pdatAb, pdatBis, False)
    End Sub

    Public Shared Sub SprachnotizEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean)
        DateiEinfuegen(pstrPfad, pstrAdressNr, pstrAdressArt, "I52", "Sprachnotizen", pDA, pDokuMan, pdatAb, pdatBis, pblnOrdnerAnlegen)
    End Sub

    ''' <summary>
    ''' Druck-Vorlagen (Vorlagen\DruckDokumente) ohne Adresse in die Vorlagen-Kategorie "DruckDokumente", die beim
    ''' ersten Dokument angelegt wird.
    ''' </summary>
    Public Shared Sub VorlageEinfuegen(pstrPfad As String, pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?)
        ' The template category is found among the template categories by its ID and created once;
        ' later calls find it.
        If IsNothing(pDokuMan.GetAlleVorlagenKategorien().FirstOrDefault(Function(k) k.KategorieID = "DruckDokumente")) Then
            pDokuMan.HauptkategorieSpeichern("DruckDokumente", "DruckDokumente", False, "", False, True)
            If Not String.IsNullOrEmpty(pDokuMan.LastError) Then Throw New Exception(pDokuMan.LastError)
        End If
        ' With empty address art and number, Hinzufuegen passes no address, and folder creation is
        ' always on.
        DateiEinfuegen(pstrPfad, "", "", "DruckDokumente", "DruckDokumente", pDA, pDokuMan, pdatAb, pdatBis, True)
    End Sub

    Private Shared Function AuftragKeyAusPfad(pstrPfad As String) As String
        ' The project number wins; the repair number is only used when the path has no
        ' "\Projekt\<Nr>\" part.
        Dim strKey As String = GetRepPrjNrFromPath(pstrPfad, True)
        Return If(String.IsNullOrEmpty(strKey), GetRepPrjNrFromPath(pstrPfad, False), strKey)
    End Function

    ''' <summary>
    ''' Legt eine Datei in die Kategorie ab: Projekt/Reparatur aus dem Pfad, mit Ordner-Anlage die Unterordner unter dem
    ''' Kategorie-Ordner als DMS-Ordner. Gibt die GUID zurück, "" wenn die Datei übersprungen wurde.
    ''' </summary>
    Private Shared Function DateiEinfuegen(pstrPfad As String, pstrAdressNr As String, pstrAdressArt As String, pstrKategorieID As String, pstrKategorieOrdner As String,
                                           pDA As DataAccess, pDokuMan As IDokumentenmanagement, pdatAb As Date?, pdatBis As Date?, pblnOrdnerAnlegen As Boolean,
                                           Optional pstrBezeichnung As String = Nothing, Optional pstrOriginalPfad As String = Nothing) As String
        ' Path checks use the original path when one is given, but the file at pstrPfad is
        ' searched and uploaded.
        Dim strOriginal As String = If(pstrOriginalPfad, pstrPfad)
        If Not ImZeitraum(strOriginal, pdatAb, pdatBis) Then Return ""

        Dim strAuftragKey As String = AuftragKeyAusPfad(strOriginal)
        Dim strOrdnerPfad As String = ""
        ' The last occurrence of the category folder counts, so its subfolders are measured from
        ' the deepest folder of that name.
        Dim intPos As Integer = strOriginal.LastIndexOf("\" & pstrKategorieOrdner & "\", StringComparison.OrdinalIgnoreCase)
        If pblnOrdnerAnlegen And intPos >= 0 Then
            ' For "...\10001\Bilder\Baustelle\a.jpg" and "Bilder" the folder becomes "Baustelle";
            ' for a file directly in "Bilder" Math.Min clamps the start to the length and the
            ' folder is "".
            strOrdnerPfad = Path.GetDirectoryName(strOriginal).Substring(Math.Min(intPos + pstrKategorieOrdner.Length + 2, Path.GetDirectoryName(strOriginal).Length))
        End If
        Dim strDateiname As String = Path.GetFileName(pstrPfad)

        Dim strErrMsg As String = ""
        ' The duplicate search covers the file, firm, category, order key, address and DMS folder,
        ' so the same file in another folder or order is imported again.
        Dim objVorhanden = New DokumentSuche(pDokuMan).DokumentSuchenMitByteAnzahlVergleich(pstrPfad, strDateiname, pDA.FirmenNr, pstrKategorieID, strAuftragKey,
                                                                                           pstrAdressArt & pstrAdressNr, strOrdnerPfad, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(strErrMsg)
        ' Returning "" here tells LieferantenRechnungEinfuegen that nothing was added.
        If Not IsNothing(objVorhanden) Then
            Protokoll.WriteEntry("Bereits im DMS: " & strOriginal, TraceEventType.Information)
            Return ""
        End If

        ' Without a given name the Bezeichnung is the uploaded file name without its extension.
        If String.IsNullOrEmpty(pstrBezeichnung) Then pstrBezeichnung = Path.GetFileNameWithoutExtension(strDateiname)
        ' The creation date is the last write time of the original file, not of an uploaded
        ' temporary copy.
        Return Hinzufuegen(pDokuMan, pDA.FirmenNr, pstrPfad, pstrKategorieID, pstrBezeichnung, "", "", strAuftragKey,
                           pstrAdressNr, pstrAdressArt, "", File.GetLastWriteTime(strOriginal), strOrdnerPfad)
    End Function

    ''' <summary>
    ''' DokumentHinzufuegen mit der Adresse in dem Parameter ihrer Adressgruppe (K, L, A, I, S, MA).
    ''' </summary>
    Private Shared Function Hinzufuegen(pDokuMan As IDokumentenmanagement, pintFirmenNr As Integer, pstrPfad As String, pstrKategorieID As String, pstrBezeichnung As String,
                                        pstrSchlagworte As String, pstrBeschreibung As String, pstrAuftragKey As String, pstrAdressNr As String, pstrAdressArt As String,
                                        pstrErstelltDurch As String, pdatErstelltAm As Date, pstrOrdnerPfad As String) As String
        ' Only the parameter of the address art gets the number: for art "L" and number "20005"
        ' only the L parameter is "20005", and an empty art fills none.
        Dim strNr = Function(strArt As String) If(pstrAdressArt = strArt, pstrAdressNr, "")
        Dim strGUID As String = pDokuMan.DokumentHinzufuegen(pintFirmenNr, pstrPfad, pstrKategorieID, pstrBezeichnung, pstrSchlagworte, pstrBeschreibung, pstrAuftragKey,
                                                             strNr("K"), strNr("L"), strNr("A"), strNr("I"), strNr("S"), strNr("MA"),
                                                             pstrErstelltDurch, pdatErstelltAm, "", pstrOrdnerPfad)
        ' A DMS error stops the import with the path attached; the GUID is only returned when
        ' LastError is empty.
        If Not String.IsNullOrEmpty(pDokuMan.LastError) Then Throw New Exception(pDokuMan.LastError & vbCrLf & If(pstrPfad, ""))
        Protokoll.WriteEntry("Importiert (" & pstrKategorieID & "): " & If(String.IsNullOrEmpty(pstrPfad), pstrBezeichnung, pstrPfad), TraceEventType.Information)
        Return strGUID
    End Function

    ''' <summary>
    ''' Datum der letzten Änderung der Datei im Übernahme-Zeitraum (Grenzen eingeschlossen; Nothing = offen)?
    ''' </summary>
    Private Shared Function ImZeitraum(pstrPfad As String, pdatAb As Date?, pdatBis As Date?) As Boolean
        ' Only the calendar day counts, so with Bis = 31.12. a file written on 31.12. at 23:59 is
        ' still in range.
        Dim datDatei As Date = File.GetLastWriteTime(pstrPfad).Date
        ' A missing bound leaves that side open; with both Nothing every file is in range.
        Return Not ((pdatAb.HasValue AndAlso datDatei < pdatAb.Value.Date) OrElse (pdatBis.HasValue AndAlso datDatei > pdatBis.Value.Date))
    End Function

End Class
End Namespace
