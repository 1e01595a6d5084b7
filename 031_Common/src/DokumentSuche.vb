' Searches the document management API for stored documents matching firm, category, order,
' address and other criteria, optionally narrowed to one folder path. DokumenteSuchen is the
' shared core that runs the filter and reports the API's LastError; the other methods build a
' filter, call it, and either take the first hit or compare the candidates with a local file. The
' comparing methods fetch each candidate's file to a local path through GetDokumentDatei, measure
' or extract it, and delete that copy before comparing.
Imports Dokumentenmanagement.API

Public Class DokumentSuche

    Private ReadOnly _DokuMan As IDokumentenmanagement

    Public Sub New(ByVal pDokuMan As IDokumentenmanagement)
        _DokuMan = pDokuMan
    End Sub

    ''' <summary>
    ''' Returns Nothing when the API reports an error, so callers check prefstrErrMsg before using
    ''' the list.
    ''' </summary>
    Public Function DokumenteSuchen(ByVal pFilter As DokumentSuchFilter, ByRef prefstrErrMsg As String, Optional ByVal pstrOrdnerPfad As String = Nothing) As List(Of Dokument)

        prefstrErrMsg = ""

        Dim aerrDokumente As List(Of Dokument) = _DokuMan.GetDokumente(pFilter, True, True)

        If (Not String.IsNullOrEmpty(_DokuMan.LastError)) Then
            prefstrErrMsg = _DokuMan.LastError
            Return Nothing
        Else
            ' Nothing means no folder filtering; an empty path matches only documents whose folder
            ' path is null or empty, since String.Equals treats null and empty as different; any
            ' other path is compared ignoring case.
            If Not IsNothing(pstrOrdnerPfad) Then
                aerrDokumente = aerrDokumente.Where(Function(d) String.Equals(d.OrdnerPfad, pstrOrdnerPfad, StringComparison.OrdinalIgnoreCase) _
                    Or (String.IsNullOrEmpty(d.OrdnerPfad) And String.IsNullOrEmpty(pstrOrdnerPfad))).ToList()
            End If

            Return aerrDokumente
        End If

    End Function

    Public Function DokumentSuchen(ByVal pstrFileName As String, ByVal pintFirmenNr As Integer, ByVal pstrKategorieID As String, ByVal pstrAdresseKey As String, ByVal pstrOrdnerPfad As String, ByRef prefstrErrMsg As String, _
                                   Optional ByVal pstrAuftragKey As String = Nothing, Optional ByVal pstrBezeichnung As String = Nothing) As Dokument

        prefstrErrMsg = ""

        ' The order key and description only take part in the search when they are passed; the
        ' other four criteria always do.
        Dim filter = New DokumentSuchFilter With {.FirmenNrSuchen = True, .FirmenNr = pintFirmenNr, .KategorieCodexIDSuchen = True, .KategorieCodexID = pstrKategorieID, .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey, .FilenameSuchen = True, .Filename = pstrFileName, .AuftragKeySuchen = Not IsNothing(pstrAuftragKey), .AuftragKey = pstrAuftragKey, .BezeichnungSuchen = Not IsNothing(pstrBezeichnung), .Bezeichnung = pstrBezeichnung}
        Dim dokumente As List(Of Dokument) = DokumenteSuchen(filter, prefstrErrMsg, pstrOrdnerPfad)

        If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then
            Return Nothing
        Else
            ' Nothing when no document matches; with several matches the first in the API's order
            ' is returned.
            Return dokumente.FirstOrDefault()
        End If

    End Function

    Public Function DokumentSuchenMitByteAnzahlVergleich(ByVal pstrDateiPfad As String, ByVal pstrFilename As String, ByVal pintFirmenNr As Integer, ByVal pstrKategorieID As String, ByVal pstrAuftragKey As String, ByVal pstrAdresseKey As String, ByVal pstrOrdnerPfad As String, ByRef prefstrErrMsg As String) As Dokument

        prefstrErrMsg = ""

        Dim filter = New DokumentSuchFilter With {.FilenameSuchen = True, .Filename = pstrFilename, .FirmenNrSuchen = True, .FirmenNr = pintFirmenNr, .KategorieCodexIDSuchen = True, .KategorieCodexID = pstrKategorieID, .AuftragKeySuchen = True, .AuftragKey = pstrAuftragKey, .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey}
        Dim dokumente As List(Of Dokument) = DokumenteSuchen(filter, prefstrErrMsg, pstrOrdnerPfad)

        ' An error or no candidate ends the search before any file is fetched or the local file is
        ' read.
        If Not String.IsNullOrEmpty(prefstrErrMsg) OrElse dokumente.Count = 0 Then Return Nothing

        ' Only file sizes are compared: with a local file of 20480 bytes and candidates of 18000
        ' and 20480 bytes, the second is returned. A missing file makes FileInfo throw, and
        ' nothing here catches it.
        Dim lngVergleichslänge As Long = New System.IO.FileInfo(pstrDateiPfad).Length

        For Each doku As Dokument In dokumente
            Dim strDokuDateipfad As String = _DokuMan.GetDokumentDatei(doku.DokumentGUID)
            Dim lngLänge As Long = New System.IO.FileInfo(strDokuDateipfad).Length

            ' The fetched copy is deleted before the check, so no temp file is left whether or not
            ' it matches.
            Common.VB.Classes.FileHelper.DeleteFile(strDokuDateipfad)

            If lngLänge = lngVergleichslänge Then Return doku
        Next

        Return Nothing
    End Function

    Public Function MailDokumentSuchen(ByVal pintFirmenNr As Integer, ByVal pstrAuftragKey As String, ByVal pstrAdresseKey As String, ByVal pstrOrdnerPfad As String, ByVal pstrBezeichnung As String, ByVal pstrSchlagworte As String, ByVal pstrErstelltDurch As String, ByVal pdatErstelltAm As Date, ByRef prefstrErrMsg As String) As Dokument

        prefstrErrMsg = ""

        ' The creation date is used as both start and end of the date range.
        Dim filter = New DokumentSuchFilter With {.FirmenNrSuchen = True, .FirmenNr = pintFirmenNr, .KategorieCodexIDSuchen = True, .KategorieCodexID = "I55", .AuftragKeySuchen = True, .AuftragKey = pstrAuftragKey, .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey, .BezeichnungSuchen = True, .Bezeichnung = pstrBezeichnung, .SchlagworteSuchen = True, .Schlagworte = pstrSchlagworte, .ErstelltDurchSuchen = True, .ErstelltDurch = pstrErstelltDurch, .ErstelltAmVonSuchen = True, .ErstelltAmVon = pdatErstelltAm, .ErstelltAmBisSuchen = True, .ErstelltAmBis = pdatErstelltAm}
        Dim dokumente As List(Of Dokument) = DokumenteSuchen(filter, prefstrErrMsg, pstrOrdnerPfad)

        If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then
            Return Nothing
        Else
            Return dokumente.FirstOrDefault()
        End If

    End Function

    Public Function NurTextDokumentSuchen(ByVal pintFirmenNr As Integer, ByVal pstrKategorieID As String, ByVal pstrAuftragKey As String, ByVal pstrAdresseKey As String, ByVal pstrBezeichnung As String, ByVal pstrSchlagworte As String, ByVal pstrBeschreibung As String, ByVal pstrErstelltDurch As String, ByVal pdatErstelltAm As Date, ByRef prefstrErrMsg As String) As Dokument

        prefstrErrMsg = ""

        Dim filter = New DokumentSuchFilter With {.FirmenNrSuchen = True, .FirmenNr = pintFirmenNr, .KategorieCodexIDSuchen = True, .KategorieCodexID = pstrKategorieID, .AuftragKeySuchen = True, .AuftragKey = pstrAuftragKey, .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey, .BezeichnungSuchen = True, .Bezeichnung = pstrBezeichnung, .SchlagworteSuchen = True, .Schlagworte = pstrSchlagworte, .VolltextSuchen = True, .Volltext = pstrBeschreibung, .ErstelltDurchSuchen = True, .ErstelltDurch = pstrErstelltDurch, .ErstelltAmVonSuchen = True, .ErstelltAmVon = pdatErstelltAm, .ErstelltAmBisSuchen = True, .ErstelltAmBis = pdatErstelltAm}
        ' No folder path is passed here, so the result is not narrowed by folder; the description
        ' goes into the full-text criterion.
        Dim dokumente As List(Of Dokument) = DokumenteSuchen(filter, prefstrErrMsg)

        If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then
            Return Nothing
        Else
            Return dokumente.FirstOrDefault()
        End If

    End Function

    Public Function PdfDokumentSuchenMitTextVergleich(ByVal pstrPdfDateiPfad As String, ByVal pintFirmenNr As Integer, ByVal pstrKategorieID As String, ByVal pstrAuftragKey As String, ByVal pstrAdresseKey As String, ByVal pstrOrdnerPfad As String, ByRef prefstrErrMsg As String) As Dokument

        prefstrErrMsg = ""

        ' The extension check ignores case, so .PDF passes; anything else returns Nothing with a
        ' message before the API is queried.
        If Not String.Equals(System.IO.Path.GetExtension(pstrPdfDateiPfad), ".pdf", StringComparison.OrdinalIgnoreCase) Then
            Dim strErrMsg As String = "Keine PDF-Datei übergeben: " & pstrPdfDateiPfad
            prefstrErrMsg = strErrMsg
            Return Nothing
        End If

        Dim filter = New DokumentSuchFilter With {.FirmenNrSuchen = True, .FirmenNr = pintFirmenNr, .KategorieCodexIDSuchen = True, .KategorieCodexID = pstrKategorieID, .AuftragKeySuchen = True, .AuftragKey = pstrAuftragKey, .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey, .FileExtensionsSuchen = True, .FileExtensions = "pdf"}
        Dim dokumente As List(Of Dokument) = DokumenteSuchen(filter, prefstrErrMsg, pstrOrdnerPfad)

        If Not String.IsNullOrEmpty(prefstrErrMsg) OrElse dokumente.Count = 0 Then
            Return Nothing
        End If

        Dim strExtraktErrMsg As String = ""
        ' The local PDF's text is extracted once, only after candidates exist, and reused for
        ' every comparison.
        Dim strPdfText As String = CalvarioPdfToolCaller.ExtractPdfText(pstrPdfDateiPfad, strExtraktErrMsg)

        If (Not String.IsNullOrEmpty(strExtraktErrMsg)) Then
            Dim strErrMsg As String = "Fehler beim Extrahieren des PDF-Dokument-Texts " & pstrPdfDateiPfad & vbNewLine & strExtraktErrMsg
            prefstrErrMsg = strErrMsg
            Return Nothing
        End If

        For Each doku As Dokument In dokumente
            Dim strDokuDateipfad As String = _DokuMan.GetDokumentDatei(doku.DokumentGUID)
            ' A failed extraction of a candidate yields an empty string and is not reported, so
            ' that candidate matches only if the local PDF's text is empty too.
            Dim strPdfTextDoku As String = CalvarioPdfToolCaller.ExtractPdfText(strDokuDateipfad, strExtraktErrMsg)

            Common.VB.Classes.FileHelper.DeleteFile(strDokuDateipfad)

            ' Texts are compared exactly and case-sensitively, and the first equal candidate is
            ' returned.
            If String.Equals(strPdfTextDoku, strPdfText) Then
                Return doku
            End If
        Next

        Return Nothing
    End Function
End Class
