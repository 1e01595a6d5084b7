' Exposes the document-management interface by passing each call to the static CodexSSt layer and
' translating between API types and CodexSSt types through the mapper singletons. Every public
' method first clears _LastError and wraps its work in a Try block. On an exception it stores a
' message in _LastError, logs it, and returns a neutral default (False, 0, Nothing, an empty
' string or an empty list) instead of throwing. Init must run before the other calls: it reads
' registry and ini settings, builds the Entity Framework connection string, loads global settings
' from the database, and registers callbacks in CodexSSt. Most Shared* properties read and write
' static CodexSSt state, so every instance shares one configuration. Editor-closed notifications
' from DokumentEditStarter are re-raised as CodexEditorClosed.
Imports Common.VB.Classes
Imports Common.VB.Classes.ErrorHelper
Imports DokManServicesNET.ServiceClient.DTOs
Imports Dokumentenmanagement.API
Imports Dokumentenmanagement.Interop.Mapping
Imports Dokumentenmanagement.Logging
Imports Dokumentenmanagement.Utils
Imports Syncfusion.Licensing
Imports Logger = Common.VB.Classes.Logging.Logger

Namespace Dokumentenmanagement.API.Impl

''' <summary>
''' Callers learn of failures only by reading LastError after a call, because exceptions never leave
''' the public methods. A default return value can also be a legitimate result, so LastError is the
''' only reliable way to tell the two apart.
''' </summary>
Public Class DokumentenmanagementImpl
    Implements IDokumentenmanagement

    ''' <summary>
    ''' Raised from Evt_DokEditStarter_CodexEditorClosed with the GUID and exit code that
    ''' DokumentEditStarter reported, passed through unchanged.
    ''' </summary>
    Public Event CodexEditorClosed(dokumentGUID As String, exitCode As Integer) Implements IDokumentenmanagement.CodexEditorClosed

    ''' <summary>
    ''' Each instance gets its own starter in the constructor. Its CodexEditorClosed subscription
    ''' lasts for the lifetime of this instance.
    ''' </summary>
    Private _DokEditStarter As DokumentEditStarter = Nothing
    ''' <summary>
    ''' Holds the message of the most recent failure. Every public method resets it first, so it
    ''' only ever describes the latest call.
    ''' </summary>
    Private _LastError As String = String.Empty

    ''' <summary>
    ''' Shared across all instances and replaced on each successful Init. This field keeps the
    ''' callbacks object referenced while CodexSSt holds delegates to its methods.
    ''' </summary>
    Shared _SharedCallbacks As DokManImplCallbacks = Nothing
    ''' <summary>
    ''' Written only by Init, which uses these three values for the EF connection string, the
    ''' DataAccess object and the callbacks object. Before Init they are Nothing.
    ''' </summary>
    Shared _SharedDBPassword As String
    Shared _SharedDBServerName As String
    Shared _SharedDBUserName As String

    ''' <summary>
    ''' Empty after a successful call. Some failures set it without an exception and without a log
    ''' entry, for example a failed upload precondition or a missing file in GetDokumentDatei.
    ''' </summary>
    Public ReadOnly Property LastError As String Implements IDokumentenmanagement.LastError
        Get
            Return _LastError
        End Get
    End Property

    ''' <summary>
    ''' Writes straight through to CodexSSt, so setting it on one instance changes it for every
    ''' instance. Init sets it from its angemeldeterUser argument.
    ''' </summary>
    Public Property SharedAngemeldeterUser As String Implements IDokumentenmanagement.SharedAngemeldeterUser
        Get
            Return CodexSSt.AngemeldeterUser
        End Get
        Set
            CodexSSt.AngemeldeterUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Init sets this from appName after checking that appName is not empty.
    ''' </summary>
    Public Property SharedAppName As String Implements IDokumentenmanagement.SharedAppName
        Get
            Return CodexSSt.AppName
        End Get
        Set
            CodexSSt.AppName = Value
        End Set
    End Property

    ''' <summary>
    ''' Base address used by the Angebotserfassungsbogen uploads to locate the web service. Init
    ''' takes it from the PAS global settings.
    ''' </summary>
    Public Property SharedDokuAppWebServiceBaseUrl As String Implements IDokumentenmanagement.SharedDokuAppWebServiceBaseUrl
        Get
            Return CodexSSt.DokuAppWebServiceBaseUrl
        End Get
        Set
            CodexSSt.DokuAppWebServiceBaseUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the enum to a Boolean. The getter returns True only for Dokumentspeicherung.DB, so any
    ''' other enum value reads as False. The setter writes DB for True and Dateisystem for False.
    ''' </summary>
    Public Property SharedBilderInDBSpeichern As Boolean Implements IDokumentenmanagement.SharedBilderInDBSpeichern
        Get
            Return CodexSSt.Bildspeicherung = Utils.Dokumentspeicherung.DB
        End Get
        Set
            CodexSSt.Bildspeicherung = If(Value, Utils.Dokumentspeicherung.DB, Utils.Dokumentspeicherung.Dateisystem)
        End Set
    End Property

    ''' <summary>
    ''' Used as KundeNr in every DTO built by the two upload methods and passed again as an argument
    ''' to the service. Init fills it from VelvelorTransmit.Kunde.
    ''' </summary>
    Public Property SharedCodexKundenNr As String Implements IDokumentenmanagement.SharedCodexKundenNr
        Get
            Return CodexSSt.CodexKundenNr
        End Get
        Set
            CodexSSt.CodexKundenNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through flag. Init sets it from the WinArchivDMS global settings.
    ''' </summary>
    Public Property SharedCodexBildAnzeige As Boolean Implements IDokumentenmanagement.SharedCodexBildAnzeige
        Get
            Return CodexSSt.CodexBildAnzeige
        End Get
        Set
            CodexSSt.CodexBildAnzeige = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through flag. Init sets it from the WinArchivDMS global settings.
    ''' </summary>
    Public Property SharedCodexPdfAnzeige As Boolean Implements IDokumentenmanagement.SharedCodexPdfAnzeige
        Get
            Return CodexSSt.CodexPdfAnzeige
        End Get
        Set
            CodexSSt.CodexPdfAnzeige = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the value changes only when Init runs again. It is the same password that is
    ''' embedded in CodexSSt.ConnectionString.
    ''' </summary>
    Public ReadOnly Property SharedDBPassword As String Implements IDokumentenmanagement.SharedDBPassword
        Get
            Return _SharedDBPassword
        End Get
    End Property

    ''' <summary>
    ''' Used as the data source for both the EF connection string and DataAccess.Server in Init.
    ''' </summary>
    Public ReadOnly Property SharedDBServerName As String Implements IDokumentenmanagement.SharedDBServerName
        Get
            Return _SharedDBServerName
        End Get
    End Property

    ''' <summary>
    ''' Used as the SQL login for both the EF connection string and DataAccess.User in Init.
    ''' </summary>
    Public ReadOnly Property SharedDBUserName As String Implements IDokumentenmanagement.SharedDBUserName
        Get
            Return _SharedDBUserName
        End Get
    End Property

    ''' <summary>
    ''' Uses the same Boolean-to-enum mapping as SharedBilderInDBSpeichern, applied to
    ''' CodexSSt.Dokumentspeicherung instead of Bildspeicherung.
    ''' </summary>
    Public Property SharedDokuInDBSpeichern As Boolean Implements IDokumentenmanagement.SharedDokuInDBSpeichern
        Get
            Return CodexSSt.Dokumentspeicherung = Utils.Dokumentspeicherung.DB
        End Get
        Set
            CodexSSt.Dokumentspeicherung = If(Value, Utils.Dokumentspeicherung.DB, Utils.Dokumentspeicherung.Dateisystem)
        End Set
    End Property

    ''' <summary>
    ''' Pass-through flag. Init sets it from the WinArchivDMS global settings.
    ''' </summary>
    Public Property SharedOCRTextErkennung As Boolean Implements IDokumentenmanagement.SharedOCRTextErkennung
        Get
            Return CodexSSt.OCRTextErkennung
        End Get
        Set
            CodexSSt.OCRTextErkennung = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through URL. Init takes it from the PAS global settings, next to the DokuApp URL.
    ''' </summary>
    Public Property SharedOnlineUnterschriftWebServiceBaseUrl As String Implements IDokumentenmanagement.SharedOnlineUnterschriftWebServiceBaseUrl
        Get
            Return CodexSSt.OnlineUnterschriftWebServiceBaseUrl
        End Get
        Set
            CodexSSt.OnlineUnterschriftWebServiceBaseUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through user number. Init sets it from its velvelorBenutzerNr argument.
    ''' </summary>
    Public Property SharedVelvelorBenutzerNr As Integer Implements IDokumentenmanagement.SharedVelvelorBenutzerNr
        Get
            Return CodexSSt.VelvelorBenutzerNr
        End Get
        Set
            CodexSSt.VelvelorBenutzerNr = Value
        End Set
    End Property

    Public Sub New()
        ' The subscription is made here, before any DokumentEditorOeffnen call can start the
        ' editor. That ordering ensures a close notification from the starter reaches this
        ' instance's event.
        _DokEditStarter = New DokumentEditStarter()
        AddHandler _DokEditStarter.CodexEditorClosed, AddressOf Evt_DokEditStarter_CodexEditorClosed
    End Sub

    ''' <summary>
    ''' Moves documents from one address key to another for a company by delegating to CodexSSt. The
    ''' outcome is reported only through LastError.
    ''' </summary>
    Public Sub AdresseKeyVonAdresseAustauschen(firmenNr As Integer, fromAdresseKey As String, toAdresseKey As String) Implements IDokumentenmanagement.AdresseKeyVonAdresseAustauschen
        _LastError = String.Empty
        Try
            CodexSSt.AdresseKeyVonAdresseAustauschen(firmenNr, fromAdresseKey, toAdresseKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the address variant, with the change limited to the given auftragKey.
    ''' </summary>
    Public Sub AdresseKeyVonAuftragAustauschen(firmenNr As Integer, auftragKey As String, fromAdresseKey As String, toAdresseKey As String) Implements IDokumentenmanagement.AdresseKeyVonAuftragAustauschen
        _LastError = String.Empty
        Try
            CodexSSt.AdresseKeyVonAuftragAustauschen(firmenNr, auftragKey, fromAdresseKey, toAdresseKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Converts each input bogen into a service DTO and sends the whole list in one web-service
    ''' call. The list is built completely before the proxy is requested, so a failure while reading
    ''' the input stops the method before any network call. An empty input sends an empty list.
    ''' </summary>
    Public Sub AngErfBoegenUploaden(firmenNr As Integer, angErfBoegen As IEnumerable(Of Angebotserfassungsbogen)) Implements IDokumentenmanagement.AngErfBoegenUploaden
        _LastError = String.Empty
        Try
            ' A Nothing argument throws here, and the catch below turns that into LastError like
            ' any other failure.
            If IsNothing(angErfBoegen) Then
                Throw New ArgumentNullException(NameOf(angErfBoegen))
            End If
            Dim angErfBogen As List(Of DokManServicesNET.ServiceClient.DTOs.Angebotserfassungsbogen) = New List(Of DokManServicesNET.ServiceClient.DTOs.Angebotserfassungsbogen)
            For Each erfb As Angebotserfassungsbogen In angErfBoegen
                ' Id is always 0 and KundeNr always comes from CodexSSt. Only Nummer and
                ' Bezeichnung are taken from the input, and firmenNr is applied to every entry.
                Dim aeb As New DokManServicesNET.ServiceClient.DTOs.Angebotserfassungsbogen With {
                                .Id = 0,
                                .KundeNr = CodexSSt.CodexKundenNr,
                                .FirmenNr = firmenNr,
                                .Nummer = erfb.Nummer,
                                .Bezeichnung = erfb.Bezeichnung
                            }
                angErfBogen.Add(aeb)
            Next
            Dim proxy As DokManServicesNET.ServiceClient.DokManServicesNETServiceClient = Nothing
            ' The proxy is looked up from the base URL that Init loaded from the PAS settings. If
            ' Init has not run, that URL is whatever CodexSSt currently holds.
            proxy = DokManWebServiceLocator.GetWebService(CodexSSt.DokuAppWebServiceBaseUrl)
            ' Task.Run starts the async service call on a pool thread. GetAwaiter().GetResult()
            ' then blocks the caller until it finishes and rethrows the original exception instead
            ' of an AggregateException.
            Dim result As DokManServicesNET.ServiceClient.DokManServicesNETResult(Of Boolean) = _
                Task.Run(Function() proxy.InsertAngErfBoegen(angErfBogen, CodexSSt.CodexKundenNr, firmenNr)).GetAwaiter().GetResult()
            ' The service reports failures in result.Error rather than by throwing. Rethrowing it
            ' routes the failure into the shared catch. The Boolean payload of the result is not
            ' inspected.
            If Not IsNothing(result.Error) Then
                Throw result.Error
            End If

        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as AngErfBoegenUploaden, but for positions. Each DTO additionally carries Zeile,
    ''' LeistNr and Mengeneinheit from its input entry.
    ''' </summary>
    Public Sub AngErfBogenPositionenUploaden(firmenNr As Integer, angErfBogenPositionen As IEnumerable(Of AngebotserfassungsbogenPosition)) Implements IDokumentenmanagement.AngErfBogenPositionenUploaden
        _LastError = String.Empty
        Try
            If IsNothing(angErfBogenPositionen) Then
                Throw New ArgumentNullException(NameOf(angErfBogenPositionen))
            End If
            ' Built in full before any network access, with one DTO per input position, in input
            ' order.
            Dim angErfBogenPos As List(Of DokManServicesNET.ServiceClient.DTOs.AngebotserfassungsbogenPositionen) = New List(Of DokManServicesNET.ServiceClient.DTOs.AngebotserfassungsbogenPositionen)
            For Each erfb As AngebotserfassungsbogenPosition In angErfBogenPositionen
                Dim aeb As New DokManServicesNET.ServiceClient.DTOs.AngebotserfassungsbogenPositionen With {
                .Id = 0,
                .KundeNr = CodexSSt.CodexKundenNr,
                .FirmenNr = firmenNr,
                .Nummer = erfb.Nummer,
                .Zeile = erfb.Zeile,
                .LeistNr = erfb.LeistNr,
                .Bezeichnung = erfb.Bezeichnung,
                .Mengeneinheit = erfb.Mengeneinheit
            }
                angErfBogenPos.Add(aeb)
            Next
            Dim proxy As DokManServicesNET.ServiceClient.DokManServicesNETServiceClient = Nothing
            proxy = DokManWebServiceLocator.GetWebService(CodexSSt.DokuAppWebServiceBaseUrl)

            ' Blocks on a pool-thread task exactly as in AngErfBoegenUploaden. An error carried in
            ' result.Error is rethrown just below.
            Dim result As DokManServicesNET.ServiceClient.DokManServicesNETResult(Of Boolean) = _
                Task.Run(Function() proxy.InsertAngErfBogenPositionen(angErfBogenPos, CodexSSt.CodexKundenNr, firmenNr)).GetAwaiter().GetResult()
            If Not IsNothing(result.Error) Then
                Throw result.Error
            End If

        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Returns False both when CodexSSt reports False and when an exception occurs. Only the latter
    ''' sets LastError.
    ''' </summary>
    Public Function DeleteDokumentCheckout(dokumentGUID As String) As Boolean Implements IDokumentenmanagement.DeleteDokumentCheckout
        _LastError = String.Empty
        Try
            Return CodexSSt.DeleteDokumentCheckout(dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing in two cases: CodexSSt returned Nothing, which leaves LastError empty, or an
    ''' exception occurred, which sets LastError. A successful result is mapped to the API Dokument
    ''' type.
    ''' </summary>
    Public Function DokumentAblegen(dokumentGUID As String, firmenNr As Integer, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String) As Dokument Implements IDokumentenmanagement.DokumentAblegen
        _LastError = String.Empty
        Try
            Dim destDokument As CodexSSt.Dokument = CodexSSt.DokumentAblegen(dokumentGUID, firmenNr, adresseKey, auftragKey, kategorieID, ordnerPfad)

            If IsNothing(destDokument) Then
                Return Nothing
            End If

            Return DokumentMapper.Instance.CreateApiEntity(destDokument)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' refError is filled by CodexSSt for expected refusals, while LastError covers only
    ''' exceptions. A caller therefore checks both.
    ''' </summary>
    Public Function DokumentAuschecken(dokumentGUID As String, programm As String, ByRef refError As String) As Boolean Implements IDokumentenmanagement.DokumentAuschecken
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentAuschecken(dokumentGUID, programm, refError)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Optional values are forwarded unchanged. checkoutStatusPruefen defaults to True, so callers
    ''' must pass False explicitly to replace the file without the checkout check.
    ''' </summary>
    Public Sub DokumentDateiAustauschen(dokumentGUID As String, dateipfad As String, Optional dateiname As String = "", Optional checkoutStatusPruefen As Boolean = True, Optional geaendertDurch As String = "", Optional geaendertAm As Date? = Nothing) Implements IDokumentenmanagement.DokumentDateiAustauschen
        _LastError = String.Empty
        Try
            CodexSSt.DokumentDateiAustauschen(dokumentGUID, dateipfad, dateiname, checkoutStatusPruefen, geaendertDurch, geaendertAm)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Omitted optional values reach CodexSSt as Nothing, not as empty strings. How each one is
    ''' treated is decided by CodexSSt.DokumentDatenAktualisieren.
    ''' </summary>
    Public Function DokumentDatenAktualisieren(dokumentGUID As String, Optional bearbStatus As String = Nothing, Optional schlagworte As String = Nothing, Optional bezeichnung As String = Nothing, Optional beschreibung As String = Nothing, Optional dateiname As String = Nothing, Optional datenQuelle As String = Nothing, Optional erstelltDurch As String = Nothing, Optional erstelltAm As Date? = Nothing) As Boolean Implements IDokumentenmanagement.DokumentDatenAktualisieren
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentDatenAktualisieren(dokumentGUID, bearbStatus, schlagworte, bezeichnung, beschreibung, dateiname, datenQuelle, erstelltDurch, erstelltAm)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    Public Function DokumentEditorOeffnen(dokumentGUID As String) As Boolean Implements IDokumentenmanagement.DokumentEditorOeffnen
        _LastError = String.Empty
        Try
            ' Starts editing through this instance's starter. The editor closing is reported
            ' later, asynchronously, through the CodexEditorClosed event.
            Return _DokEditStarter.EditDokument(dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the download on a pool thread and blocks until it is done. On an exception the result
    ''' is 0, so a 0 together with a non-empty LastError means failure.
    ''' </summary>
    Public Function DokumenteDownloaden() As Integer Implements IDokumentenmanagement.DokumenteDownloaden
        _LastError = String.Empty
        Try
            Return Task.Run(Function() CodexSSt.DokumenteDownloaden()).GetAwaiter().GetResult()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' As with checkout, refError carries CodexSSt's own refusal text and LastError carries
    ''' exceptions.
    ''' </summary>
    Public Function DokumentEinchecken(dokumentGUID As String, ByRef refError As String) As Boolean Implements IDokumentenmanagement.DokumentEinchecken
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentEinchecken(dokumentGUID, refError)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the address's documents for the company from fromAdresseKey to toAdresseKey. Failures
    ''' surface only in LastError.
    ''' </summary>
    Public Sub DokumenteVonAdresseKopieren(firmenNr As Integer, fromAdresseKey As String, toAdresseKey As String) Implements IDokumentenmanagement.DokumenteVonAdresseKopieren
        _LastError = String.Empty
        Try
            CodexSSt.DokumenteVonAdresseKopieren(firmenNr, fromAdresseKey, toAdresseKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the documents of the given address through CodexSSt. Exceptions are logged and
    ''' reported in LastError.
    ''' </summary>
    Public Sub DokumenteVonAdresseLoeschen(firmenNr As Integer, adresseKey As String) Implements IDokumentenmanagement.DokumenteVonAdresseLoeschen
        _LastError = String.Empty
        Try
            CodexSSt.DokumenteVonAdresseLoeschen(firmenNr, adresseKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Copy between order keys within one company. This is the counterpart of
    ''' DokumenteVonAdresseKopieren.
    ''' </summary>
    Public Sub DokumenteVonAuftragKopieren(firmenNr As Integer, fromAuftragKey As String, toAuftragKey As String) Implements IDokumentenmanagement.DokumenteVonAuftragKopieren
        _LastError = String.Empty
        Try
            CodexSSt.DokumenteVonAuftragKopieren(firmenNr, fromAuftragKey, toAuftragKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Takes both auftragKey and adresseKey and forwards them in that order to CodexSSt.
    ''' </summary>
    Public Sub DokumenteVonAuftragLoeschen(firmenNr As Integer, auftragKey As String, adresseKey As String) Implements IDokumentenmanagement.DokumenteVonAuftragLoeschen
        _LastError = String.Empty
        Try
            CodexSSt.DokumenteVonAuftragLoeschen(firmenNr, auftragKey, adresseKey)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' firmenNr comes first in this signature but is passed to CodexSSt after dateiname, and the
    ''' interface parameters map to CodexSSt by position. Adding or reordering a parameter therefore
    ''' needs both lists changed together. Returns the string from CodexSSt, or String.Empty on
    ''' failure.
    ''' </summary>
    Public Function DokumentHinzufuegen(firmenNr As Integer, dateipfad As String, kategorieID As String, bezeichnung As String, schlagworte As String, beschreibung As String, Optional auftragID As String = "", Optional kundeID As String = "",
                                        Optional lieferantID As String = "", Optional architektID As String = "", Optional interessentID As String = "", Optional adresseID As String = "", Optional mitarbeiterID As String = "",
                                        Optional erstelltDurch As String = "", Optional erstelltAm As Date? = Nothing, Optional dateiname As String = "", Optional ordnerPfad As String = "",
                                        Optional bearbStatus As String = "", Optional datenQuelle As String = "", Optional dokumentGUID As String = "") As String Implements IDokumentenmanagement.DokumentHinzufuegen
        _LastError = String.Empty
        Try

            ' Init sets ConnectionString only after its appName and registry checks succeed. If
            ' Init was skipped or exited before that step, the call fails here with a clear
            ' message instead of deeper inside CodexSSt.
            If String.IsNullOrEmpty(CodexSSt.ConnectionString) Then
                Throw New InvalidOperationException("Leerer ConnectionString! --> Init wurde vermutlich nicht aufgerufen...")
            End If

            Return CodexSSt.DokumentHinzufuegen(dateipfad, kategorieID, bezeichnung, schlagworte, beschreibung, auftragID, kundeID, lieferantID, architektID, interessentID, adresseID,
                                                mitarbeiterID, erstelltDurch, erstelltAm, dateiname, firmenNr, ordnerPfad, bearbStatus, datenQuelle, dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Removes the document from one directory only, given by verzeichnisGUID. Contrast this with
    ''' DokumentUeberallLoeschen.
    ''' </summary>
    Public Function DokumentInVerzeichnisLoeschen(dokumentGUID As String, verzeichnisGUID As String) As Boolean Implements IDokumentenmanagement.DokumentInVerzeichnisLoeschen
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentInVerzeichnisLoeschen(dokumentGUID, verzeichnisGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The copy's target is described by company, address key, order key, category and folder path.
    ''' The new document is returned mapped to the API type, or Nothing as in DokumentAblegen.
    ''' </summary>
    Public Function DokumentKopieren(sourceDokumentGUID As String, destFirmenNr As Integer, destAdresseKey As String, destAuftragKey As String, destKategorieID As String, destOrdnerPfad As String) As Dokument Implements IDokumentenmanagement.DokumentKopieren
        _LastError = String.Empty
        Try
            Dim destDokument As CodexSSt.Dokument = CodexSSt.DokumentKopieren(sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)

            If IsNothing(destDokument) Then
                Return Nothing
            End If

            Return DokumentMapper.Instance.CreateApiEntity(destDokument)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns CodexSSt's integer result. On an exception it returns 0 and sets LastError.
    ''' </summary>
    Public Function DokumentUeberallLoeschen(dokumentGUID As String) As Integer Implements IDokumentenmanagement.DokumentUeberallLoeschen
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentUeberallLoeschen(dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Upload happens in two steps: a synchronous precondition check, then the upload itself on a
    ''' pool thread with the caller blocked until it ends.
    ''' </summary>
    Public Sub DokumentUploaden(firmenNr As Integer, dokumentGUID As String, geraeteID As String, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String) Implements IDokumentenmanagement.DokumentUploaden
        _LastError = String.Empty
        Try
            Dim dmsError As String = ""

            ' When the check fails, LastError gets a German message with the GUID and CodexSSt's
            ' reason. Nothing is uploaded, logged or thrown in that case.
            If Not CodexSSt.DokUploadBedPruefen(dokumentGUID, dmsError) Then
                _LastError = String.Format("Das Dokument mit der GUID {0} konnte aus folgendem Grund nicht hochgeladen werden:", dokumentGUID) + vbNewLine + dmsError
            Else
                ' The task's value is discarded. Only exceptions rethrown by GetResult affect
                ' LastError.
                Task.Run(Function() CodexSSt.DokumentUploaden(firmenNr, dokumentGUID, geraeteID, adresseKey, auftragKey, kategorieID, ordnerPfad)).GetAwaiter().GetResult()
            End If

        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Unlike copying, moving also takes sourceVerzeichnisGUID to name the directory the document
    ''' leaves. The result is mapped to the API type or is Nothing.
    ''' </summary>
    Public Function DokumentVerschieben(sourceDokumentGUID As String, sourceVerzeichnisGUID As String, destFirmenNr As Integer, destAdresseKey As String, destAuftragKey As String, destKategorieID As String, destOrdnerPfad As String) As Dokument Implements IDokumentenmanagement.DokumentVerschieben
        _LastError = String.Empty
        Try
            Dim destDokument As CodexSSt.Dokument = CodexSSt.DokumentVerschieben(sourceDokumentGUID, sourceVerzeichnisGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)

            If IsNothing(destDokument) Then
                Return Nothing
            End If

            Return DokumentMapper.Instance.CreateApiEntity(destDokument)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the refError/LastError split used by check-in and checkout.
    ''' </summary>
    Public Function DokumentZuruecksetzen(dokumentGUID As String, ByRef refError As String) As Boolean Implements IDokumentenmanagement.DokumentZuruecksetzen
        _LastError = String.Empty
        Try
            Return CodexSSt.DokumentZuruecksetzen(dokumentGUID, refError)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return False
        End Try
    End Function

    Public Function GetAlleDokumentCheckouts() As List(Of DokumentCheckout) Implements IDokumentenmanagement.GetAlleDokumentCheckouts
        _LastError = String.Empty
        Try
            ' The result is converted with Select. If CodexSSt returned Nothing, the Select call
            ' throws and the catch returns an empty list with LastError set.
            Dim dmsEntities As List(Of CodexSSt.DokumentCheckout) = CodexSSt.GetAlleDokumentCheckouts()

            Return dmsEntities.Select(Function(c) DokumentCheckoutMapper.Instance.CreateApiEntity(c)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of DokumentCheckout)
        End Try
    End Function

    Public Function GetAlleKategorien() As List(Of Kategorie) Implements IDokumentenmanagement.GetAlleKategorien
        _LastError = String.Empty
        Try
            ' False requests the normal categories. GetAlleVorlagenKategorien makes the same call
            ' with True.
            Dim dmsEntities As List(Of CodexSSt.Kategorie) = CodexSSt.GetAlleKategorien(False)

            Return dmsEntities.Select(Function(k) KategorieMapper.Instance.CreateApiEntity(k)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Kategorie)
        End Try
    End Function

    Public Function GetAlleVorlagenKategorien() As List(Of Kategorie) Implements IDokumentenmanagement.GetAlleVorlagenKategorien
        _LastError = String.Empty
        Try
            ' The only difference from GetAlleKategorien is the True argument, which asks CodexSSt
            ' for template categories.
            Dim dmsEntities As List(Of CodexSSt.Kategorie) = CodexSSt.GetAlleKategorien(True)

            Return dmsEntities.Select(Function(k) KategorieMapper.Instance.CreateApiEntity(k)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Kategorie)
        End Try
    End Function

    ''' <summary>
    ''' Returns CodexSSt's path for the checked-out file, or String.Empty after an exception.
    ''' </summary>
    Public Function GetAusgecheckteDokumentDatei(dokumentGUID As String) As String Implements IDokumentenmanagement.GetAusgecheckteDokumentDatei
        _LastError = String.Empty
        Try
            Return CodexSSt.GetAusgecheckteDokumentDatei(dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    Public Function GetDokumentCheckout(dokumentGUID As String) As DokumentCheckout Implements IDokumentenmanagement.GetDokumentCheckout
        _LastError = String.Empty
        Try
            ' Nothing from CodexSSt stays Nothing without setting LastError. That means "no
            ' checkout", distinct from a failure.
            Dim destCheckout As CodexSSt.DokumentCheckout = CodexSSt.GetDokumentCheckout(dokumentGUID)

            If IsNothing(destCheckout) Then
                Return Nothing
            End If

            Return DokumentCheckoutMapper.Instance.CreateApiEntity(destCheckout)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return Nothing
        End Try
    End Function

    Public Function GetDokumentDatei(dokumentGUID As String) As String Implements IDokumentenmanagement.GetDokumentDatei
        _LastError = String.Empty
        Try
            ' CodexSSt supplies the path. The check below only tests that the file exists.
            Dim dokumentDatei As String = CodexSSt.GetDokumentDatei(dokumentGUID)

            ' A missing file sets LastError but the path is still returned, so callers must check
            ' LastError before opening the file. File.Exists also returns False for Nothing or an
            ' empty path rather than throwing.
            If Not IO.File.Exists(dokumentDatei) Then
                _LastError = "Die Dokument-Datei mit der GUID " + dokumentGUID + " wurde nicht gefunden."
            End If

            Return dokumentDatei
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    Public Function GetDokumente(filter As DokumentSuchFilter, volltextEinlesen As Boolean, ordnerPfadErmitteln As Boolean) As List(Of Dokument) Implements IDokumentenmanagement.GetDokumente
        _LastError = String.Empty
        Try
            ' The API filter is converted into CodexSSt's filter type first. The two Boolean
            ' options go to CodexSSt unchanged.
            Dim dmsFilter As CodexSSt.DokumentSuchFilter = DokumentSuchFilterMapper.Instance.CreateDmsEntity(filter)
            Dim dmsEntities As List(Of CodexSSt.Dokument) = CodexSSt.GetDokumente(dmsFilter, volltextEinlesen, ordnerPfadErmitteln)

            Return dmsEntities.Select(Function(d) DokumentMapper.Instance.CreateApiEntity(d)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Dokument)
        End Try
    End Function

    Public Function GetDokumenteBySQL(sqlCond As String, volltextEinlesen As Boolean, ordnerPfadErmitteln As Boolean, ParamArray parameters() As Object) As List(Of Dokument) Implements IDokumentenmanagement.GetDokumenteBySQL
        _LastError = String.Empty
        Try
            ' sqlCond and parameters are handed to CodexSSt as given. With no extra arguments, the
            ' ParamArray arrives as an empty array rather than Nothing.
            Dim dmsEntities As List(Of CodexSSt.Dokument) = CodexSSt.GetDokumenteBySQL(sqlCond, volltextEinlesen, ordnerPfadErmitteln, parameters)

            Return dmsEntities.Select(Function(d) DokumentMapper.Instance.CreateApiEntity(d)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Dokument)
        End Try
    End Function

    Public Function GetHauptkategorien(filter As KategorieSuchFilter) As List(Of Kategorie) Implements IDokumentenmanagement.GetHauptkategorien
        _LastError = String.Empty
        Try
            ' The filter is mapped to CodexSSt's KategorieSuchFilter. Each returned Kategorie is
            ' mapped back to the API type.
            Dim dmsFilter As CodexSSt.KategorieSuchFilter = KategorieSuchFilterMapper.Instance.CreateDmsEntity(filter)
            Dim dmsEntities As List(Of CodexSSt.Kategorie) = CodexSSt.GetHauptkategorien(dmsFilter)

            Return dmsEntities.Select(Function(k) KategorieMapper.Instance.CreateApiEntity(k)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Kategorie)
        End Try
    End Function

    Public Function GetKategorie(kategorieID As String) As Kategorie Implements IDokumentenmanagement.GetKategorie
        _LastError = String.Empty
        Try
            ' Nothing means the category was not found and leaves LastError empty. An exception
            ' also yields Nothing, but with LastError set.
            Dim destKategorie As CodexSSt.Kategorie = CodexSSt.GetKategorie(kategorieID)

            If IsNothing(destKategorie) Then
                Return Nothing
            End If

            Return KategorieMapper.Instance.CreateApiEntity(destKategorie)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return Nothing
        End Try
    End Function

    Public Function GetKategorieIconDatei(kategorieID As String) As String Implements IDokumentenmanagement.GetKategorieIconDatei
        _LastError = String.Empty
        Try
            ' Returns the icon file path from CodexSSt, or String.Empty after an exception.
            Return CodexSSt.GetKategorieIconDatei(kategorieID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    Public Function GetUnterkategorien(filter As KategorieSuchFilter) As List(Of Kategorie) Implements IDokumentenmanagement.GetUnterkategorien
        _LastError = String.Empty
        Try
            ' Same mapping pattern as GetHauptkategorien, but the list comes from
            ' CodexSSt.GetUnterkategorien.
            Dim dmsFilter As CodexSSt.KategorieSuchFilter = KategorieSuchFilterMapper.Instance.CreateDmsEntity(filter)
            Dim dmsEntities As List(Of CodexSSt.Kategorie) = CodexSSt.GetUnterkategorien(dmsFilter)

            Return dmsEntities.Select(Function(k) KategorieMapper.Instance.CreateApiEntity(k)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Kategorie)
        End Try
    End Function

    Public Function GetVerzeichnisse(filter As VerzeichnisSuchFilter) As List(Of Verzeichnis) Implements IDokumentenmanagement.GetVerzeichnisse
        _LastError = String.Empty
        Try
            ' Directories are filtered with a mapped VerzeichnisSuchFilter and converted with
            ' VerzeichnisMapper.
            Dim dmsFilter As CodexSSt.VerzeichnisSuchFilter = VerzeichnisSuchFilterMapper.Instance.CreateDmsEntity(filter)
            Dim dmsEntities As List(Of CodexSSt.Verzeichnis) = CodexSSt.GetVerzeichnisse(dmsFilter)

            Return dmsEntities.Select(Function(k) VerzeichnisMapper.Instance.CreateApiEntity(k)).ToList()
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of Verzeichnis)
        End Try
    End Function

    ''' <summary>
    ''' Builds a main category and saves it through CodexSSt. The return value is CodexSSt's string
    ''' result, or String.Empty on failure.
    ''' </summary>
    Public Function HauptkategorieSpeichern(hauptkategorieID As String, bezeichnung As String, nurTextErlaubt As Boolean, iconFilePath As String, istIntern As Boolean, istVorlage As Boolean, Optional adressgruppenCodexIDs As String = "") As String Implements IDokumentenmanagement.HauptkategorieSpeichern
        _LastError = String.Empty
        Try
            Dim adressCodexIDs As List(Of String)

            ' The IDs are split on commas without trimming, so "A,B" gives ["A","B"] while "A, B"
            ' gives ["A"," B"]. An empty or Nothing argument assigns the category to all IDs from
            ' AdressgruppenCodexID.AllCodexIDs.
            If Not String.IsNullOrEmpty(adressgruppenCodexIDs) Then
                adressCodexIDs = adressgruppenCodexIDs.Split(","c).ToList()
            Else
                adressCodexIDs = CodexSSt.AdressgruppenCodexID.AllCodexIDs.ToList()
            End If

            ' DruckenErlaubt and KonfigErlaubt are always False for main categories saved here.
            Dim kat As New CodexSSt.Kategorie With {
                    .CodexID = hauptkategorieID,
                    .Bezeichnung = bezeichnung,
                    .NurTextErlaubt = nurTextErlaubt,
                    .DruckenErlaubt = False,
                    .KonfigErlaubt = False,
                    .AdressgruppenCodexIDs = adressCodexIDs,
                    .IstVorlage = istVorlage,
                    .IstIntern = istIntern
                }
            ' A failed icon read is only logged as a warning. The category is still saved without
            ' an icon, and LastError stays empty.
            If Not String.IsNullOrEmpty(iconFilePath) Then
                Try
                    kat.Icon = IO.File.ReadAllBytes(iconFilePath)
                Catch ex As Exception
                    Logger.WriteEntry("Das Hauptkategorie-Icon '" + iconFilePath + "' konnte nicht eingelesen werden." + vbNewLine + GetErrMsg(ex, False), TraceEventType.Warning)
                End Try
            End If

            Return CodexSSt.HauptkategorieSpeichern(kat)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Sets up the process-wide state all other calls rely on. It configures logging, resolves
    ''' paths from the registry and calsavex.ini, sets beta flags, builds the connection string,
    ''' loads three settings records, and registers callbacks. Any check that fails sets LastError
    ''' and exits, leaving the steps already done in effect.
    ''' </summary>
    Public Sub Init(dbServerName As String, dbUserName As String, dbPassword As String, angemeldeterUser As String, velvelorBenutzerNr As Integer, appName As String) Implements IDokumentenmanagement.Init
        _LastError = String.Empty
        Try
            ' The component library's license is registered before any of its components are used.
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

            ' The logger is replaced only when it is not already a TraceSourceLogger, so calling
            ' Init again keeps the existing logger instance.
            If Not TypeOf Logging.DmsLogger.Instance Is TraceSourceLogger Then
                Logging.DmsLogger.Instance = New TraceSourceLogger()
            End If

            ' Checked before any path or database work. An empty appName leaves CodexSSt's paths
            ' and ConnectionString unchanged.
            If String.IsNullOrEmpty(appName) Then
                _LastError = "Der Name der Applikation wurde nicht festgelegt."
                Logger.WriteEntry(_LastError)
                Exit Sub
            End If

            ' Built from the common application data folder, for example "C:\ProgramData" followed
            ' by "\Codex\Client\Velvelor". It is used only for the PDF editor path below.
            Dim codexClientDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Codex\Client\Velvelor"

            ' Reads the value VelveLor under Software\Codex\Pfade in HKEY_LOCAL_MACHINE through
            ' RegistryHelper. An empty or missing value stops Init.
            Dim velvelorPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor")

            If String.IsNullOrEmpty(velvelorPath) Then
                _LastError = "Der Velvelor-Pfad wurde nicht in der Registry gefunden."
                Logger.WriteEntry(_LastError)
                Exit Sub
            End If

            ' Removing the trailing backslash keeps the joined paths below single-separated.
            ' "D:\VelveLor\" becomes "D:\VelveLor", which gives "D:\VelveLor\calsavex.ini".
            velvelorPath = velvelorPath.TrimEnd("\"c)


            ' The document root comes from SQLDokuPath in the [Version] section of calsavex.ini. If
            ' that entry is empty or absent, it falls back to the Velvelor path plus "\Dokumente".
            ' The trailing backslash is trimmed for the same reason as above.
            Dim velvelorDokuPath As String = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", velvelorPath + "\calsavex.ini")
            velvelorDokuPath = If(Not String.IsNullOrEmpty(velvelorDokuPath), velvelorDokuPath.TrimEnd("\"c), velvelorPath + "\Dokumente")

            ' With velvelorDokuPath "D:\VelveLor\Dokumente", the target becomes
            ' "D:\VelveLor\Dokumente\WinArchivDMS" and the template folder becomes
            ' "D:\VelveLor\Dokumente\Vorlagen\DruckDokumente\Projekt".
            CodexSSt.VelvelorServerPfad = velvelorPath
            CodexSSt.ZielverzeichnisDokumente = velvelorDokuPath + "\WinArchivDMS"
            CodexSSt.VorlagenVerzeichnis = velvelorDokuPath + "\Vorlagen\DruckDokumente\Projekt"

            CodexSSt.CodexPdfEditorDateipfad = codexClientDir + "\Tools\CodexPdfEditor\CodexPdfEditor.exe"

            ' A beta flag is on only when its [Beta] entry is exactly "1". Values such as "true",
            ' " 1" or a missing key (default "") all turn it off.
            Dim value As String = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "UnterschriftenServer", "", velvelorPath + "\calsavex.ini")
            CodexSSt.BetaUnterschriftenServer = String.Equals(value, "1")

            value = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "Thumb", "", velvelorPath + "\calsavex.ini")
            CodexSSt.BetaThumbUpload = String.Equals(value, "1")

            value = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "BildEditor", "", velvelorPath + "\calsavex.ini")
            CodexSSt.BetaBildEditor = String.Equals(value, "1")

            ' Stored before the connection string is built, because the lines below read them back
            ' through the SharedDB* properties.
            _SharedDBServerName = dbServerName
            _SharedDBUserName = dbUserName
            _SharedDBPassword = dbPassword

            ' The builder places the values into a well-formed provider string. The catalog is
            ' fixed to "Dokumentenmanagement", SQL authentication is used, and
            ' MultipleActiveResultSets lets several readers stay open on one connection.
            Dim sbCS As New SqlClient.SqlConnectionStringBuilder()

            sbCS.DataSource = SharedDBServerName
            sbCS.UserID = SharedDBUserName
            sbCS.Password = SharedDBPassword
            sbCS.InitialCatalog = "Dokumentenmanagement"
            sbCS.IntegratedSecurity = False
            sbCS.MultipleActiveResultSets = True

            ' Wraps the provider string in an Entity Framework metadata connection string that
            ' points at the DB.Model resources. Because the provider string sits inside double
            ' quotes, each embedded " is doubled to "" so it survives parsing.
            CodexSSt.ConnectionString = String.Format("metadata=res://*/DB.Model.csdl|res://*/DB.Model.ssdl|res://*/DB.Model.msl;provider=System.Data.SqlClient;provider connection string=""{0};App=EntityFramework""", sbCS.ConnectionString.Replace("""", """"""))

            ' A separate DataAccess object with the same server and credentials. It feeds the
            ' repositories below and is independent of the EF connection string.
            Dim da As New Common.VB.Classes.DataAccess() With {
                    .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL,
                    .Server = SharedDBServerName,
                    .User = SharedDBUserName,
                    .Password = SharedDBPassword
                   }


            ' The VelvelorTransmit record supplies the customer number. A Nothing result or any
            ' error message stops Init before any Shared* setting is written.
            Dim velvelorTransmitRepos As New Common.VB.Data.Repositories.VelvelorTransmitRepository(da)
            Dim msg As String = ""
            Dim velvelorTransmit As Common.VB.Data.Entities.VelvelorTransmit = velvelorTransmitRepos.Get(msg)

            If IsNothing(velvelorTransmit) Or Not String.IsNullOrEmpty(msg) Then
                _LastError = "Die Codex-Kundendaten konnten nicht geladen werden."

                If Not String.IsNullOrEmpty(msg) Then
                    _LastError += vbNewLine + vbNewLine + msg
                End If

                Exit Sub
            End If

            ' An error message stops Init. A missing record is replaced by a new entity, so its
            ' default property values become the settings.
            Dim p As New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(da)

            Dim winArchivDMSGlobalEinst As Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen = p.Get(0, msg)

            If Not String.IsNullOrEmpty(msg) Then
                _LastError = "Die WinArchivDMS-Einstellungen konnten nicht geladen werden." + vbNewLine + vbNewLine + msg
                Exit Sub
            End If

            If IsNothing(winArchivDMSGlobalEinst) Then
                winArchivDMSGlobalEinst = New Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen
            End If

            ' These PAS settings provide both web-service base URLs. They use the same abort and
            ' default rules as the WinArchivDMS settings.
            Dim pasGlobaleEinstellungsRepos As New Common.VB.Data.Repositories.XPASGlobalEinstellungenRepository(da)
            Dim pasGlobalEinstellungs As Common.VB.Data.Entities.XPASGlobalEinstellungen = pasGlobaleEinstellungsRepos.Get(0, msg)

            If Not String.IsNullOrEmpty(msg) Then
                _LastError = "Die PhotoAppSynchro-Einstellungen konnten nicht geladen werden." + vbNewLine + vbNewLine + msg
                Exit Sub
            End If

            If IsNothing(pasGlobalEinstellungs) Then
                pasGlobalEinstellungs = New Common.VB.Data.Entities.XPASGlobalEinstellungen
            End If

            ' These writes run only after all three loads succeed. The paths, beta flags and
            ' ConnectionString set earlier remain in place when a later load fails.
            SharedAppName = appName
            SharedAngemeldeterUser = angemeldeterUser
            SharedVelvelorBenutzerNr = velvelorBenutzerNr

            ' The two Boolean settings pass through the property setters, which turn them into
            ' Dokumentspeicherung enum values in CodexSSt.
            SharedDokuInDBSpeichern = winArchivDMSGlobalEinst.DokuInDBSpeichern
            SharedBilderInDBSpeichern = winArchivDMSGlobalEinst.BilderInDBSpeichern
            SharedCodexKundenNr = velvelorTransmit.Kunde
            SharedDokuAppWebServiceBaseUrl = pasGlobalEinstellungs.DokuAppWebServiceBaseUrl
            SharedOnlineUnterschriftWebServiceBaseUrl = pasGlobalEinstellungs.OnlineUnterschriftWebServiceBaseUrl
            SharedOCRTextErkennung = winArchivDMSGlobalEinst.OCRTextErkennung
            SharedCodexPdfAnzeige = winArchivDMSGlobalEinst.CodexPdfAnzeige
            SharedCodexBildAnzeige = winArchivDMSGlobalEinst.CodexBildAnzeige

            ' The callbacks object gets the credentials and the document root. Its methods are
            ' registered as delegates so CodexSSt can look up an address key from an order key and
            ' write import protocol entries. The Shared field keeps this object referenced.
            _SharedCallbacks = New DokManImplCallbacks(SharedDBServerName, SharedDBUserName, SharedDBPassword, velvelorDokuPath)
            CodexSSt.CallbackGetAdresseKeyByAuftragKey = New CodexSSt.GetAdresseKeyByAuftragKeyDelegate(AddressOf _SharedCallbacks.GetAdresseKeyByAuftragKey)
            CodexSSt.CallbackWriteImportProtocolEntry = New CodexSSt.WriteImportProtocolEntryDelegate(AddressOf _SharedCallbacks.WriteImportProtocolEntry)

        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    ''' <summary>
    ''' Builds a subcategory linked to its parent through ElternKategorieCodexID. Address groups and
    ''' the print and config flags are not set here, so they keep the Kategorie defaults.
    ''' </summary>
    Public Function UnterkategorieSpeichern(hauptkategorieID As String, unterkategorieID As String, bezeichnung As String, iconFilePath As String, istIntern As Boolean, istVorlage As Boolean) As String Implements IDokumentenmanagement.UnterkategorieSpeichern
        _LastError = String.Empty
        Try
            Dim kat As New CodexSSt.Kategorie() With {
                    .CodexID = unterkategorieID,
                    .ElternKategorieCodexID = hauptkategorieID,
                    .Bezeichnung = bezeichnung,
                    .IstVorlage = istVorlage,
                    .IstIntern = istIntern
                }

            ' Same icon handling as for main categories: a read failure is logged as a warning and
            ' the subcategory is saved without an icon.
            If Not String.IsNullOrEmpty(iconFilePath) Then
                Try
                    kat.Icon = IO.File.ReadAllBytes(iconFilePath)
                Catch ex As Exception
                    Logger.WriteEntry("Das Unterkategorie-Icon '" + iconFilePath + "' konnte nicht eingelesen werden." + vbNewLine + GetErrMsg(ex, False), TraceEventType.Warning)
                End Try
            End If

            Return CodexSSt.UnterkategorieSpeichern(kat)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return String.Empty
        End Try
    End Function

    Public Function UnterschriftenDokumentUploaden(dokumentGUID As String, kannUnterschriebenWerdenBis As Date, firmenNr As Integer, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String) As String Implements IDokumentenmanagement.UnterschriftenDokumentUploaden
        _LastError = String.Empty
        Try
            Dim dmsError As String = ""

            ' Uses the same precondition as DokumentUploaden. On failure it returns "" with the
            ' reason in LastError and uploads nothing.
            If Not CodexSSt.DokUploadBedPruefen(dokumentGUID, dmsError) Then
                _LastError = String.Format("Das Dokument mit der GUID {0} konnte aus folgendem Grund nicht hochgeladen werden:", dokumentGUID) + vbNewLine + dmsError
                Return ""
            End If

            ' Runs the signature upload on a pool thread. The string it returns becomes this
            ' method's result.
            Dim uploadTask As Task(Of String) = Task.Run(Function() CodexSSt.UnterschriftenDokumentUploaden(dokumentGUID, kannUnterschriebenWerdenBis, firmenNr, adresseKey, auftragKey, kategorieID, ordnerPfad))

            ' Blocks until the task ends and rethrows its original exception, if any. Reading
            ' Result afterwards then returns immediately.
            uploadTask.GetAwaiter().GetResult()

            Return uploadTask.Result
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return ""
        End Try
    End Function

    Public Sub DokumentUploadenZuCodexAppPro(dokumentGUID As String, mitarbeiterGUIDs As String) Implements IDokumentenmanagement.DokumentUploadenZuCodexAppPro
        _LastError = String.Empty
        Try
            ' The GUIDs are split on commas without trimming, so "g1,g2" gives two entries and ""
            ' gives one empty entry. A Nothing argument throws here and ends in the catch.
            Dim mitarbeiterCodexIDs As List(Of String) = mitarbeiterGUIDs.Split(","c).ToList()
            Dim dmsError As String = ""

            ' CodexSSt reports expected errors through dmsError rather than by throwing. A
            ' non-empty value is copied to LastError and logged at Error level.
            CodexSSt.DokumentUploadenZuCodexAppPro(dokumentGUID, mitarbeiterCodexIDs, dmsError)

            If Not String.IsNullOrEmpty(dmsError) Then
                _LastError = dmsError
                Logger.WriteEntry($"{NameOf(DokumentUploadenZuCodexAppPro)}: {dmsError}", TraceEventType.Error)
            End If
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    Public Sub DokumentUploadenZuCodexAppProFuerAlle(dokumentGUID As String) Implements IDokumentenmanagement.DokumentUploadenZuCodexAppProFuerAlle
        _LastError = String.Empty
        Try
            Dim dmsError As String = ""

            ' Same as the targeted upload, but without an employee list. Errors arrive through
            ' dmsError and are treated the same way.
            CodexSSt.DokumentUploadenZuCodexAppProFuerAlle(dokumentGUID, dmsError)

            If Not String.IsNullOrEmpty(dmsError) Then
                _LastError = dmsError
                Logger.WriteEntry($"{NameOf(DokumentUploadenZuCodexAppProFuerAlle)}: {dmsError}", TraceEventType.Error)
            End If
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    Public Sub DokumentEntfernenVonCodexAppPro(dokumentGUID As String, mitarbeiterGUIDs As String) Implements IDokumentenmanagement.DokumentEntfernenVonCodexAppPro
        _LastError = String.Empty
        Try
            ' Splits the GUID list exactly as DokumentUploadenZuCodexAppPro does, with the same
            ' handling of Nothing and empty input.
            Dim mitarbeiterCodexIDs As List(Of String) = mitarbeiterGUIDs.Split(","c).ToList()
            Dim dmsError As String = ""

            CodexSSt.DokumentEntfernenVonCodexAppPro(dokumentGUID, mitarbeiterCodexIDs, dmsError)

            If Not String.IsNullOrEmpty(dmsError) Then
                _LastError = dmsError
                Logger.WriteEntry($"{NameOf(DokumentEntfernenVonCodexAppPro)}: {dmsError}", TraceEventType.Error)
            End If
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    Public Sub DokumentEntfernenVonCodexAppProFuerAlle(dokumentGUID As String) Implements IDokumentenmanagement.DokumentEntfernenVonCodexAppProFuerAlle
        _LastError = String.Empty
        Try
            Dim dmsError As String = ""

            ' The all-employees removal reports failures through dmsError, which is copied to
            ' LastError and logged.
            CodexSSt.DokumentEntfernenVonCodexAppProFuerAlle(dokumentGUID, dmsError)

            If Not String.IsNullOrEmpty(dmsError) Then
                _LastError = dmsError
                Logger.WriteEntry($"{NameOf(DokumentEntfernenVonCodexAppProFuerAlle)}: {dmsError}", TraceEventType.Error)
            End If
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
        End Try
    End Sub

    Public Function GetMitarbeiterGUIDsByDokumentGUID(dokumentGUID As String) As List(Of String) Implements IDokumentenmanagement.GetMitarbeiterGUIDsByDokumentGUID
        _LastError = String.Empty
        Try
            ' Returns CodexSSt's list of GUIDs. After an exception it returns an empty list rather
            ' than Nothing.
            Return CodexSSt.GetMitarbeiterGUIDsByDokumentGUID(dokumentGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of String)
        End Try
    End Function

    Public Function GetDokumentGUIDsByMitarbeiterGUID(mitarbeiterGUID As String) As List(Of String) Implements IDokumentenmanagement.GetDokumentGUIDsByMitarbeiterGUID
        _LastError = String.Empty
        Try
            ' This is the reverse lookup of GetMitarbeiterGUIDsByDokumentGUID and uses the same
            ' empty-list fallback.
            Return CodexSSt.GetDokumentGUIDsByMitarbeiterGUID(mitarbeiterGUID)
        Catch ex As Exception
            _LastError = GetErrMsg(ex)
            Logger.WriteEntry(GetErrMsg(ex, False))
            Return New List(Of String)
        End Try
    End Function

#Region "Private Methods"

    ''' <summary>
    ''' Exceptions thrown by CodexEditorClosed subscribers are logged here and do not propagate back
    ''' into DokumentEditStarter. LastError is not touched because no public call is in progress.
    ''' </summary>
    Private Sub Evt_DokEditStarter_CodexEditorClosed(dokumentGUID As String, exitCode As Integer)
        Try
            RaiseEvent CodexEditorClosed(dokumentGUID, exitCode)
        Catch ex As Exception
            Logger.WriteEntry(GetErrMsg(ex, False), TraceEventType.Error)
        End Try
    End Sub

#End Region

End Class

End Namespace
