' Wraps two SOAP services behind simple calls: one fetches a single article, the other prices a
' list of article quantities in one request. The public methods translate between the local
' Artikel, ArtikelMenge and ArtikelPreis classes and the GalsaRio service types. The actual calls
' go through the private DB-Functions, which build the request objects and use WCFServiceInvoker
' instances that are created lazily and kept for the object's lifetime. Errors never leave the
' public methods: any exception is stored in the ByRef message, logged and answered with an empty
' result.
Imports Common.VB.Classes
Imports WellaLia.Classes

Namespace WellaLia
Public Class WellaLia

    ''' <summary>
    ''' Created on first use by the properties below, then reused for every later call on this
    ''' instance.
    ''' </summary>
    Private _ArtikelPreiseService As WCFServiceInvoker(Of GalsaRio.ArtikelPreise.zartikelpreise11)
    Private _ArtikelService As WCFServiceInvoker(Of GalsaRio.Artikel.zartikel11)

    Private ReadOnly Property ArtikelPreiseService As WCFServiceInvoker(Of GalsaRio.ArtikelPreise.zartikelpreise11)

        Get
            If IsNothing(_ArtikelPreiseService) Then

                ' The price service uses the binding "binding_SOAP121", while the article service
                ' below uses "binding_SOAP12".
                _ArtikelPreiseService = New WCFServiceInvoker(Of GalsaRio.ArtikelPreise.zartikelpreise11)("binding_SOAP121",
                                                           "SERVICE_USER", "SERVICE_PASSWORD")

            End If
            Return _ArtikelPreiseService
        End Get

    End Property

    Private ReadOnly Property ArtikelService As WCFServiceInvoker(Of GalsaRio.Artikel.zartikel11)

        Get
            If IsNothing(_ArtikelService) Then

                _ArtikelService = New WCFServiceInvoker(Of GalsaRio.Artikel.zartikel11)("binding_SOAP12",
                                                           "SERVICE_USER", "SERVICE_PASSWORD")

            End If
            Return _ArtikelService
        End Get

    End Property

#Region "Construction"
    ''' <summary>
    ''' Or-ing keeps whatever protocols the process already allows and adds TLS 1.2, 1.1 and 1.0;
    ''' ServicePointManager is process-wide, so this also affects every other connection the process
    ''' opens.
    ''' </summary>
    Public Sub New()

        'Unterschiedliche Securityprotocols zulassen
        Net.ServicePointManager.SecurityProtocol =
                System.Net.ServicePointManager.SecurityProtocol Or
                Net.SecurityProtocolType.Tls12 Or
                Net.SecurityProtocolType.Tls11 Or
                Net.SecurityProtocolType.Tls

    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' Customer number, user and password are passed through unchanged as IV_VAR1 to IV_VAR3 of the
    ''' request; when the service sends no article, an Artikel with all fields empty comes back.
    ''' </summary>
    Public Function GetArtikel(pstrKundennr As String,
                               pstrBenutzer As String,
                               pstrPasswort As String,
                               pstrArtikelNr As String,
                               ByRef prefstrErrMsg As String) As Artikel

        Try

            Dim loArtikel As New Artikel
            'einzelnen Artikel abholen
            Dim loLANNOVELArtikel As GalsaRio.Artikel.ZSOA_ARTIKEL = GetZSOAArtikel(pstrKundennr, pstrBenutzer, pstrPasswort, pstrArtikelNr)

            If Not IsNothing(loLANNOVELArtikel) Then

                loArtikel.ArtikelNr = loLANNOVELArtikel.MATNR
                ' The two description parts are joined with no separator, e.g. "ABC" and "DEF"
                ' give "ABCDEF".
                loArtikel.Kurztext = loLANNOVELArtikel.MAKTX_1 & loLANNOVELArtikel.MAKTX_2
                loArtikel.Mengeneinheit = loLANNOVELArtikel.MEINS

            End If

            Return loArtikel
        Catch ex As Exception

            ' The message is only written on failure, and an empty Artikel is also the not-found
            ' result, so callers must preset this text to tell the two apart.
            prefstrErrMsg = ex.Message
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Return New Artikel

        End Try

    End Function

    ''' <summary>
    ''' The result follows the count and order of the service's price lines, not of the input list.
    ''' </summary>
    Public Function GetArtikelPreis(pstrKundennr As String,
                                    pstrBenutzer As String,
                                    pstrPasswort As String,
                                    plisArtikelMenge As List(Of ArtikelMenge),
                                    ByRef prefstrErrMsg As String) As List(Of ArtikelPreis)

        Try

            Dim lisResArtikelPreis As New List(Of ArtikelPreis)

            ' CDec throws for a quantity outside the Decimal range or NaN, and a Nothing input
            ' list also throws; both land in the Catch.
            Dim lisLANNOVELArtikelMenge As New List(Of GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_MENGE)

            'LANNOVEL Request füllen
            plisArtikelMenge.ForEach(Sub(am) lisLANNOVELArtikelMenge.Add(
                        New GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_MENGE With {
                        .MATNR = am.Artikelnummer,
                        .VRKME = am.Mengeneinheit,
                        .WKMENGE = CDec(am.Auftragsmenge)}))

            'Preise aus LANNOVEL abholen
            Dim lofpArtikelPreise As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREIS() =
                                GetZSOAArtikelPreise(pstrKundennr, pstrBenutzer, pstrPasswort, lisLANNOVELArtikelMenge)

            'LANNOVEL Artikelpreise im Ergebnis bereitstellen
            For Each fpArtikelPreis As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREIS In lofpArtikelPreise

                ' If the response carries no price array, the loop's null reference lands in the
                ' Catch and an empty list is returned together with the error text.
                Dim loResArtikelPreis As New ArtikelPreis
                ' Only the input number has its leading zeros stripped, so input "000123" matches
                ' a returned MATNR of "123"; if an article appears twice, the first input line
                ' wins.
                Dim loArtikelMenge As ArtikelMenge = plisArtikelMenge.FirstOrDefault(Function(p) p.Artikelnummer.TrimStart("0"c) = fpArtikelPreis.MATNR)

                If IsNothing(loArtikelMenge) Then
                    ' Without a match, the number is kept exactly as the service sent it.
                    loResArtikelPreis.ArtikelNr = fpArtikelPreis.MATNR
                Else
                    ' With a match, the caller's own spelling, including leading zeros, is
                    ' returned.
                    loResArtikelPreis.ArtikelNr = loArtikelMenge.Artikelnummer
                End If
                loResArtikelPreis.Mengeneinheit = fpArtikelPreis.VRKME
                ' The Decimal values from the service are converted to Double here.
                loResArtikelPreis.AuftragsMenge = CDbl(fpArtikelPreis.WKMENGE)
                loResArtikelPreis.NettoEK = CDbl(fpArtikelPreis.SNETWR)
                loResArtikelPreis.GesamtNettoEK = CDbl(fpArtikelPreis.GNETWR)
                lisResArtikelPreis.Add(loResArtikelPreis)

            Next

            Return lisResArtikelPreis
        Catch ex As Exception

            prefstrErrMsg = ex.Message
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Return New List(Of ArtikelPreis)

        End Try

    End Function

#End Region

#Region "DB-Functions"
    ''' <summary>
    ''' Exceptions are not caught here; they propagate to the Catch in GetArtikel.
    ''' </summary>
    Private Function GetZSOAArtikel(pstrIV_VAR1 As String,
                               pstrIV_VAR2 As String,
                               pstrIV_VAR3 As String,
                               pstrIV_MatNr As String) As GalsaRio.Artikel.ZSOA_ARTIKEL

        'Function Call with request object
        Dim loArtRequest As New GalsaRio.Artikel.ZSOA_ARTIKELRequest
        loArtRequest.ZSOA_ARTIKEL = New GalsaRio.Artikel.ZSOA_ARTIKEL1

        With loArtRequest.ZSOA_ARTIKEL

            .IV_VAR1 = pstrIV_VAR1
            .IV_VAR2 = pstrIV_VAR2
            .IV_VAR3 = pstrIV_VAR3
            .IV_MATNR = pstrIV_MatNr

        End With

        ' The first call creates the invoker through ArtikelService; if the response part is
        ' Nothing, the chained member access throws.
        Return ArtikelService.Invoke(Function(service) service.ZSOA_ARTIKEL(loArtRequest)).ZSOA_ARTIKELResponse.EVS_ARTIKEL

    End Function

    Private Function GetZSOAArtikelPreise(pstrIV_VAR1 As String,
                                          pstrIV_VAR2 As String,
                                          pstrIV_VAR3 As String,
                                          poArtikelMenge As List(Of GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_MENGE)) As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREIS()

        'Function Call with request object
        Dim loArtPreiseRequest As New GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISERequest
        loArtPreiseRequest.ZSOA_ARTIKEL_PREISE = New GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISE

        With loArtPreiseRequest.ZSOA_ARTIKEL_PREISE

            .IV_VAR1 = pstrIV_VAR1
            .IV_VAR2 = pstrIV_VAR2
            .IV_VAR3 = pstrIV_VAR3
            ' The request takes an array, so the list is copied into one.
            .IVT_ARTIKEL = poArtikelMenge.ToArray

        End With

        Return ArtikelPreiseService.Invoke(Function(service) service.ZSOA_ARTIKEL_PREISE(loArtPreiseRequest)).ZSOA_ARTIKEL_PREISEResponse.EVT_ARTIKEL_PREISE

    End Function

#End Region


End Class
End Namespace
