' Wraps calls to an IDokumentenmanagement API object into single workflow methods that each return
' a DokuManServiceResult instead of leaving the caller to inspect API state. Each method makes one
' or more API calls and reads the API's LastError right after each. A non-empty LastError becomes
' an Error result whose Details holds that text. A false return value or a filled error string
' from the call becomes a Cancel result with a readable message. The injected user, computer and
' application names are shared state, used to check and create check-outs.
Imports Dokumentenmanagement.API

' Orchestriert die dokumentenbezogenene Nutzung von Doku-Man als Edit-Control in WinPlaner zusammenhängende Workflows von einem einzelnen 
' API-Aufruf. Hintergrund: Doku-Man ist keine abgeschlossene Anwendung, sondern eine Sammlung von Services, die in verschiedenen Kontexten
' angewandt werden und hat kein spezielles Design für das Edit-Control als Anwendungsfall. 
' Historisch sind deshalb nach und nach unter Edit-Control-Verwendung am Aufrufer Aufrufsequenzen entstanden, die sehr Datei-nah und fehleranfällig waren.
' Dieses Service-Objekt stellt mehrjährige Erfahrungswerte zusammen in einer komplexeren Aufrufsequenz, totalooiert Fehler für den Aufrufer und bietet eine sehr zentrale und
' universale Sicht zur Orchestrierung in WinPlaner.

Public Class DokuManService
    ''' <summary>
    ''' Passed to the API as the application name when a document is checked out.
    ''' </summary>
    Private ReadOnly _AppName As String
    ''' <summary>
    ''' Compared with the computer recorded on an existing check-out. A check-out by the same user
    ''' on a different machine counts as someone else's.
    ''' </summary>
    Private ReadOnly _ComputerName As String
    Private ReadOnly _UserName As String

    ''' <summary>
    ''' Set only in the constructor, so every workflow method talks to the same API instance and
    ''' reads that instance's LastError.
    ''' </summary>
    Private _DokuMan As IDokumentenmanagement
    Public Sub New(pDokuMan As IDokumentenmanagement, pstrAppName As String, pstrUserName As String, pstrComputerName As String)
        _DokuMan = pDokuMan
        _AppName = pstrAppName
        _UserName = pstrUserName
        _ComputerName = pstrComputerName
    End Sub

    Public ReadOnly Property DokuMan As IDokumentenmanagement
        Get
            Return _DokuMan
        End Get
    End Property

    ''' <summary>
    ''' Returns the local file path of the checked-out document as PayLoad. If a check-out is made
    ''' here and the file cannot then be delivered, the check-out is undone so the document is not
    ''' left locked.
    ''' </summary>
    Public Function DokumentAuschecken(ByVal pstrDokumentGUID As String, ByVal pbolCancelIfCheckedOutByCurrentUser As Boolean) As DokuManServiceResult(Of String)
        Dim DateiCheckout As DokumentCheckout = Me.DokuMan.GetDokumentCheckout(pstrDokumentGUID)
        If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler Ermitteln des Bearbeitungs-Status des Dokuments",
                                                                                                  .Details = Me.DokuMan.LastError}
        End If
        ' True only when a check-out exists and both its user and computer match this service's
        ' values. An existing check-out by this user on another computer gives False.
        Dim bolAusgechecktDurchAktuellenBenutzer As Boolean = Not IsNothing(DateiCheckout) AndAlso DateiCheckout.AusgechecktDurch = Me._UserName AndAlso DateiCheckout.Computer = Me._ComputerName
        ' With the flag set, a check-out is requested even when this user and computer already
        ' hold one. Otherwise the existing check-out is reused, and the code goes straight to
        ' fetching the file.
        If pbolCancelIfCheckedOutByCurrentUser Or Not bolAusgechecktDurchAktuellenBenutzer Then
            Dim strError As String = ""
            ' The API reports refusals, such as a lock held by someone else, through strError or a
            ' False return rather than through LastError. That is why these become Cancel rather
            ' than Error below.
            Dim bolOK As Boolean = Me.DokuMan.DokumentAuschecken(pstrDokumentGUID, Me._AppName, strError)
            If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
                Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Auschecken des Dokuments",
                                                                                                      .Details = Me.DokuMan.LastError}
            End If
            ' The message gains the phrase about the reason and the reason text, after a blank
            ' line, only when strError is filled. With only a False return, the short sentence is
            ' used alone.
            If Not bolOK Or Not String.IsNullOrEmpty(strError) Then
                Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Cancel) With {.Message = "Das Dokument konnte" & If(String.IsNullOrEmpty(strError), "", " aus folgendem Grund") & " nicht zur Bearbeitung geöffnet werden" _
                                                              & If(String.IsNullOrEmpty(strError), "", ":" & vbCrLf & vbCrLf & strError)}
            End If
        End If

        ' This runs whether or not a check-out was made in this call. The file on disk must exist
        ' for the result to be OK.
        Dim DeliveredDokuFilePath As String = Me.DokuMan.GetAusgecheckteDokumentDatei(pstrDokumentGUID)
        If Not IO.File.Exists(DeliveredDokuFilePath) Or Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            ' Unter Umständen hat das Auschecken dennoch funktioniert, die Datei wird aber beschädigt oder vom Filehandler der lokalen Dokumentenablage auserhalb von WinPlaner Open geblockt. Deshalb die kürzlich erfolgte Zuwiderhandlung zurücknehmen
            Dim strPreviousLastError As String = Me.DokuMan.LastError
            ' Rolls back only when this call made the check-out. A check-out the user already held
            ' stays in place. The rollback's own result is ignored.
            If Not bolAusgechecktDurchAktuellenBenutzer Then Me.DokumentZuruecksetzen(pstrDokumentGUID)
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Bereitstellen des Dokuments zur Bearbeitung",
                                                                                                  .Details = strPreviousLastError}
        End If

        Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.OK) With {.PayLoad = DeliveredDokuFilePath}
    End Function

    ''' <summary>
    ''' Hands the new file for an existing document to the API, with a fixed True, an empty string
    ''' and Nothing as the remaining arguments. An empty document name is passed through unchanged.
    ''' </summary>
    Public Function DokumentDateiAustauschen(ByVal pstrDokumentGUID As String, ByVal pstrDokumentDateiPfad As String, Optional ByVal pstrDokumentName As String = "") As DokuManServiceResult
        ' The API's return value is not used. Success is judged only by LastError.
        Me.DokuMan.DokumentDateiAustauschen(pstrDokumentGUID, pstrDokumentDateiPfad, pstrDokumentName, True, "", Nothing)
        If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Austauschen des Dokuments",
                                                                                      .Details = Me.DokuMan.LastError}
        End If
        Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
    End Function

    ''' <summary>
    ''' Checks the document back in. LastError is tested before the refusal case, so an API error
    ''' wins over a refusal text when both are present.
    ''' </summary>
    Public Function DokumentEinchecken(ByVal pstrDokumentGUID As String) As DokuManServiceResult
        Dim strError As String = ""
        Dim bolOK As Boolean = Me.DokuMan.DokumentEinchecken(pstrDokumentGUID, strError)
        If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Einchecken des Dokuments",
                                                                                                  .Details = Me.DokuMan.LastError}
        End If
        If Not bolOK Or Not String.IsNullOrEmpty(strError) Then
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Cancel) With {.Message = "Das Dokument konnte" & If(String.IsNullOrEmpty(strError), "", " aus folgendem Grund") & " nicht gespeichert werden" _
                                                      & If(String.IsNullOrEmpty(strError), "", ":" & vbCrLf & vbCrLf & strError)}
        End If

        Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
    End Function

    ''' <summary>
    ''' Creates a new document from the metadata in pDokument plus a file path. The new document's
    ''' GUID is returned as PayLoad.
    ''' </summary>
    Public Function DokumentHinzufuegen(pDokument As Dokument, pstrDokumentDateiPfad As String) As DokuManServiceResult(Of String)
        ' AdresseKey is split by its prefix into six separate address arguments, and at most one
        ' of them is filled. For example, "K1234" puts "1234" into the first slot and leaves the
        ' rest empty. "MA17" matches only the two-letter test, because its first letter is M, and
        ' gives "17" in the sixth slot. A key with any other prefix, or an empty key, fills none
        ' of the slots.
        Dim strDokumentGUID As String = DokuMan.DokumentHinzufuegen(pDokument.FirmenNr, pstrDokumentDateiPfad, pDokument.KategorieCodexID, pDokument.Bezeichnung, pDokument.Schlagworte, pDokument.Volltext,
                                pDokument.AuftragKey,
                                If(Left(pDokument.AdresseKey, 1) = "K", Mid(pDokument.AdresseKey, 2), ""),
                                If(Left(pDokument.AdresseKey, 1) = "L", Mid(pDokument.AdresseKey, 2), ""),
                                If(Left(pDokument.AdresseKey, 1) = "A", Mid(pDokument.AdresseKey, 2), ""),
                                If(Left(pDokument.AdresseKey, 1) = "I", Mid(pDokument.AdresseKey, 2), ""),
                                If(Left(pDokument.AdresseKey, 1) = "S", Mid(pDokument.AdresseKey, 2), ""),
                                If(Left(pDokument.AdresseKey, 2) = "MA", Mid(pDokument.AdresseKey, 3), ""),
                                pDokument.ErstelltDurch, pDokument.ErstelltAm,
                                pDokument.Filename, pDokument.OrdnerPfad, "", "", "")

        ' An empty GUID counts as a failure even without a LastError, so Details may then be
        ' empty.
        If String.IsNullOrEmpty(strDokumentGUID) Or Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Hinzufügen des Dokuments",
                                                                                                  .Details = Me.DokuMan.LastError}
        End If

        Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.OK) With {.PayLoad = strDokumentGUID}
    End Function

    ''' <summary>
    ''' Passes all arguments straight through to the API. The outcome is decided only by LastError.
    ''' </summary>
    Public Function DokumentUploaden(ByVal pintFirmenNr As Integer, ByVal pstrDokumentGUID As String, ByVal pstrGeraeteID As String, ByVal pstrAdresseKey As String, ByVal pstrAuftragKey As String, ByVal pstrKategorieID As String, ByVal pstrOrdnerPfad As String) As DokuManServiceResult
        Me.DokuMan.DokumentUploaden(pintFirmenNr, pstrDokumentGUID, pstrGeraeteID, pstrAdresseKey, pstrAuftragKey, pstrKategorieID, pstrOrdnerPfad)
        If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Hochladen des Dokuments",
                                                                                      .Details = Me.DokuMan.LastError}
        End If
        Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
    End Function

    ''' <summary>
    ''' Releases a check-out so other users can edit the document again. DokumentAuschecken also
    ''' calls this to roll back a failed delivery.
    ''' </summary>
    Public Function DokumentZuruecksetzen(ByVal pstrDokumentGUID As String) As DokuManServiceResult
        Dim strError As String = ""
        Dim bolOK As Boolean = Me.DokuMan.DokumentZuruecksetzen(pstrDokumentGUID, strError)
        If Not String.IsNullOrEmpty(Me.DokuMan.LastError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler bei der Wiederfreigabe des Dokuments für andere Benutzer",
                                                                                      .Details = Me.DokuMan.LastError}
        End If
        If Not bolOK Or Not String.IsNullOrEmpty(strError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Cancel) With {.Message = "Das Dokument konnte" & If(String.IsNullOrEmpty(strError), "", " aus folgendem Grund") & " nicht für andere Benutzer wieder freigegeben werden" _
                                                                & If(String.IsNullOrEmpty(strError), "", ":" & vbCrLf & vbCrLf & strError)}
        End If

        Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
    End Function

    ''' <summary>
    ''' Searches for documents in the fixed category "I57" that match the search term "Bautagebuch".
    ''' The search is limited to the company number from AppSettings and to the given address and
    ''' order keys.
    ''' </summary>
    Public Function GetBautagebücher(ByVal pstrAdresseKey As String, ByVal pstrAuftragKey As String, ByVal pdatDatum As Date?) As DokuManServiceResult(Of List(Of Dokument))
        Dim SuchFilter As New DokumentSuchFilter With {.FirmenNrSuchen = True, .FirmenNr = AppSettings.FirmenNr,
                                                       .AdresseKeySuchen = True, .AdresseKey = pstrAdresseKey,
                                                       .AuftragKeySuchen = True, .AuftragKey = pstrAuftragKey,
                                                       .KategorieCodexIDSuchen = True, .KategorieCodexID = "I57",
                                                       .SuchbegriffSuchen = True, .Suchbegriff = "Bautagebuch"}
        ' When a date is given, the folder-date range starts and ends on that same day. .Date
        ' drops the time, so a value at 14:30 gives midnight of that day for both bounds.
        If pdatDatum IsNot Nothing Then
            SuchFilter.OrdnerDatumVonSuchen = True
            SuchFilter.OrdnerDatumVon = pdatDatum.Value.Date
            SuchFilter.OrdnerDatumBisSuchen = True
            SuchFilter.OrdnerDatumBis = pdatDatum.Value.Date
        End If
        Dim Bautagebücher As List(Of Dokument) = DokuMan.GetDokumente(SuchFilter, False, False)

        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(Of List(Of Dokument))(DokuManServiceResult.ResultCode.Error) With {.Message = "Fehler beim Einlesen der Bautagebücher",
                                                                                                              .Details = DokuMan.LastError}
        End If
        ' Documents with no folder date are dropped from the result even when no date filter was
        ' set. The caller only ever receives documents that have a folder date.
        Dim Bautagebücher_AlleMitOrdnerDatum As List(Of Dokument) = Bautagebücher.Where(Function(d) d.OrdnerDatum IsNot Nothing).ToList
        Return New DokuManServiceResult(Of List(Of Dokument))(DokuManServiceResult.ResultCode.OK) With {.PayLoad = Bautagebücher_AlleMitOrdnerDatum}
    End Function

End Class
