' Exposes a document-management service to COM clients by wrapping one IDokumentenmanagement
' instance, which DokumentenmanagementFactory creates in the constructor. Each property other than
' LastError, and each public method, forwards to that instance. After each call, the instance's
' LastError is copied into this object's LastError, so COM callers read a message instead of
' relying on exceptions. Methods that exchange objects or lists copy each item with Mapper.Map
' between the API types and this layer's types; these methods, plus DokumentDatenAktualisieren and
' DokumentHinzufuegen, catch and log any exception and return an empty value. The wrapped
' instance's CodexEditorClosed event is re-raised as this class's own event.
Imports System.Runtime.InteropServices
Imports Dokumentenmanagement.API
Imports System.Reflection

Namespace Dokumentenmanagement.Interop
''' <summary>
''' ComClass builds the COM class identity, the class interface and the events interface from the
''' three GUID constants below. Changing any of them changes the identity that already registered
''' clients bind to.
''' </summary>
<ComVisible(True), ComClass(DokumentenmanagementInterop.ClassId, DokumentenmanagementInterop.InterfaceId, DokumentenmanagementInterop.EventsId)>
Public Class DokumentenmanagementInterop

#Region "COM GUIDs"

  Public Const ClassId As String = "9bf84b2d-8fba-4327-9612-0629f903d5a2"
  Public Const EventsId As String = "9d9829a9-8e51-42d3-ad5e-aa746826e9a8"
  Public Const InterfaceId As String = "5ce2009c-679e-4d4a-b653-3514def66dae"

#End Region

#Region "Events"

  ''' <summary>
  ''' Raised only from Evt_DokuMan_CodexEditorClosed, so it fires each time the wrapped instance
  ''' raises its own CodexEditorClosed, carrying the same document GUID and exit code.
  ''' </summary>
  Public Event CodexEditorClosed(ByVal dokumentGUID As String, ByVal exitCode As Integer)

#End Region

#Region "Members"

  ''' <summary>
  ''' The single wrapped implementation. It is set once in New and never replaced here, so every
  ''' property and method acts on the same instance and its settings.
  ''' </summary>
  Private _DokuMan As IDokumentenmanagement
  ''' <summary>
  ''' Starts empty, so LastError reads empty before any call. Pass-through methods overwrite it only
  ''' after the wrapped call returns, so if that call throws, the previous message stays. Methods
  ''' with a Try clear it first.
  ''' </summary>
  Private _LastError As String = String.Empty

#End Region

#Region "Properties"

  ''' <summary>
  ''' Message from the most recent call: either the wrapped instance's LastError copied after the
  ''' call, or text built from an exception caught in this class.
  ''' </summary>
  Public ReadOnly Property LastError As String
    Get
      Return _LastError
    End Get
  End Property

  ''' <summary>
  ''' The Shared properties hold no state in this class. Each get and set goes straight to the
  ''' wrapped instance, so a value set here is read back from there.
  ''' </summary>
  Public Property SharedAngemeldeterUser As String
    Get
      Return _DokuMan.SharedAngemeldeterUser
    End Get
    Set(ByVal value As String)
      _DokuMan.SharedAngemeldeterUser = value
    End Set
  End Property

  Public Property SharedAppName As String
    Get
      Return _DokuMan.SharedAppName
    End Get
    Set(ByVal value As String)
      _DokuMan.SharedAppName = value
    End Set
  End Property

  Public Property SharedDokuAppWebServiceBaseUrl As String
    Get
      Return _DokuMan.SharedDokuAppWebServiceBaseUrl
    End Get
    Set(ByVal value As String)
      _DokuMan.SharedDokuAppWebServiceBaseUrl = value
    End Set
  End Property

  Public Property SharedBilderInDBSpeichern As Boolean
    Get
      Return _DokuMan.SharedBilderInDBSpeichern
    End Get
    Set(ByVal value As Boolean)
      _DokuMan.SharedBilderInDBSpeichern = value
    End Set
  End Property

  Public Property SharedCodexKundenNr As String
    Get
      Return _DokuMan.SharedCodexKundenNr
    End Get
    Set(ByVal value As String)
      _DokuMan.SharedCodexKundenNr = value
    End Set
  End Property

  Public Property SharedCodexBildAnzeige As Boolean
    Get
      Return _DokuMan.SharedCodexBildAnzeige
    End Get
    Set(ByVal value As Boolean)
      _DokuMan.SharedCodexBildAnzeige = value
    End Set
  End Property

  Public Property SharedCodexPdfAnzeige As Boolean
    Get
      Return _DokuMan.SharedCodexPdfAnzeige
    End Get
    Set(ByVal value As Boolean)
      _DokuMan.SharedCodexPdfAnzeige = value
    End Set
  End Property

  ''' <summary>
  ''' This class has no setter for the three DB properties. The only DB values it passes to the
  ''' wrapped instance are the dbServerName, dbUserName and dbPassword arguments of Init.
  ''' </summary>
  Public ReadOnly Property SharedDBPassword As String
    Get
      Return _DokuMan.SharedDBPassword
    End Get
  End Property

  Public ReadOnly Property SharedDBServerName As String
    Get
      Return _DokuMan.SharedDBServerName
    End Get
  End Property

  Public ReadOnly Property SharedDBUserName As String
    Get
      Return _DokuMan.SharedDBUserName
    End Get
  End Property

  Public Property SharedDokuInDBSpeichern As Boolean
    Get
      Return _DokuMan.SharedDokuInDBSpeichern
    End Get
    Set(ByVal value As Boolean)
      _DokuMan.SharedDokuInDBSpeichern = value
    End Set
  End Property

  Public Property SharedOCRTextErkennung As Boolean
    Get
      Return _DokuMan.SharedOCRTextErkennung
    End Get
    Set(ByVal value As Boolean)
      _DokuMan.SharedOCRTextErkennung = value
    End Set
  End Property

  Public Property SharedOnlineUnterschriftWebServiceBaseUrl As String
    Get
      Return _DokuMan.SharedOnlineUnterschriftWebServiceBaseUrl
    End Get
    Set(ByVal value As String)
      _DokuMan.SharedOnlineUnterschriftWebServiceBaseUrl = value
    End Set
  End Property

  Public Property SharedVelvelorBenutzerNr As Integer
    Get
      Return _DokuMan.SharedVelvelorBenutzerNr
    End Get
    Set(ByVal value As Integer)
      _DokuMan.SharedVelvelorBenutzerNr = value
    End Set
  End Property

#End Region

#Region "Events"

  ''' <summary>
  ''' Attached in New. It only re-raises, so COM clients subscribed through the events interface
  ''' receive the wrapped instance's notification with the same arguments.
  ''' </summary>
  Private Sub Evt_DokuMan_CodexEditorClosed(ByVal dokumentGUID As String, ByVal exitCode As Integer)
    RaiseEvent CodexEditorClosed(dokumentGUID, exitCode)

  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' A public parameterless constructor is what lets COM clients create the class. The wrapped
  ''' instance must be created before anything else because every property and method dereferences
  ''' _DokuMan. The handler is attached once per object and is not detached anywhere in this class.
  ''' </summary>
  Public Sub New()
    _DokuMan = DokumentenmanagementFactory.Create
    AddHandler _DokuMan.CodexEditorClosed, AddressOf Evt_DokuMan_CodexEditorClosed

  End Sub

  ''' <summary>
  ''' Pass-through pattern used by the simple members: forward the arguments, then copy LastError.
  ''' There is no Try, so an exception from the wrapped call reaches the COM caller.
  ''' </summary>
  Public Sub AdresseKeyVonAdresseAustauschen(firmenNr As Integer, fromAdresseKey As String, toAdresseKey As String)
    _DokuMan.AdresseKeyVonAdresseAustauschen(firmenNr, fromAdresseKey, toAdresseKey)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub AdresseKeyVonAuftragAustauschen(firmenNr As Integer, auftragKey As String, fromAdresseKey As String, toAdresseKey As String)
    _DokuMan.AdresseKeyVonAuftragAustauschen(firmenNr, auftragKey, fromAdresseKey, toAdresseKey)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' Converts the COM-side list into the List(Of API.Angebotserfassungsbogen) the API takes,
  ''' copying each element into a fresh API object. It then hands the whole list over in one call.
  ''' </summary>
  Public Sub AngErfBoegenUploaden(firmenNr As Integer, angErfBoegen As AngebotserfassungsbogenList)
    _LastError = String.Empty

    Try
      ' A Nothing list becomes an ArgumentNullException so it follows the catch path: LastError
      ' gets its message, the error is logged and the wrapped upload is never called.
      If IsNothing(angErfBoegen) Then Throw New ArgumentNullException(NameOf(angErfBoegen))

      Dim _angErfBoegen As New List(Of API.Angebotserfassungsbogen)
      ' The index runs from 0 to Count - 1, so 3 items give idx 0, 1 and 2. For an empty list
      ' Count - 1 is -1, the body never runs, and an empty list is still passed on.
      For idx As Integer = 0 To angErfBoegen.Count - 1
        Dim angErfBogen As API.IAngebotserfassungsbogen = angErfBoegen(idx)

        Dim _angErfBogen As New API.Angebotserfassungsbogen
        ' Both sides are typed as IAngebotserfassungsbogen. The flags request public instance
        ' members declared on the type itself, leaving out inherited ones.
        Common.VB.Classes.Mapper.Map(Of API.IAngebotserfassungsbogen, API.IAngebotserfassungsbogen)(angErfBogen, _angErfBogen, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        _angErfBoegen.Add(_angErfBogen)
      Next

      _DokuMan.AngErfBoegenUploaden(firmenNr, _angErfBoegen)
      ' Reached only if the upload returns normally. A non-empty value here means the API reported
      ' a problem without throwing.
      _LastError = _DokuMan.LastError

    Catch ex As Exception
      ' The stored message and the logged message come from two separate GetErrMsg calls; the
      ' logged one passes False as the second argument.
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
    End Try

  End Sub

  ''' <summary>
  ''' Same conversion, null check and error handling as AngErfBoegenUploaden, applied to position
  ''' items and AngErfBogenPositionenUploaden.
  ''' </summary>
  Public Sub AngErfBogenPositionenUploaden(firmenNr As Integer, angErfBogenPositionen As AngebotserfassungsbogenPositionList)
    _LastError = String.Empty

    Try
      If IsNothing(angErfBogenPositionen) Then Throw New ArgumentNullException(NameOf(angErfBogenPositionen))

      Dim _angErfBogenPositionen As New List(Of API.AngebotserfassungsbogenPosition)
      For idx As Integer = 0 To angErfBogenPositionen.Count - 1
        Dim angErfBogenPosition As API.IAngebotserfassungsbogenPosition = angErfBogenPositionen(idx)

        Dim _angErfBogenPosition As New API.AngebotserfassungsbogenPosition
        Common.VB.Classes.Mapper.Map(Of API.IAngebotserfassungsbogenPosition, API.IAngebotserfassungsbogenPosition)(angErfBogenPosition, _angErfBogenPosition, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        _angErfBogenPositionen.Add(_angErfBogenPosition)
      Next

      _DokuMan.AngErfBogenPositionenUploaden(firmenNr, _angErfBogenPositionen)
      _LastError = _DokuMan.LastError

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
    End Try

  End Sub

  ''' <summary>
  ''' The Boolean from the wrapped call is returned unchanged; read LastError alongside a False
  ''' result.
  ''' </summary>
  Public Function DeleteDokumentCheckout(dokumentGUID As String) As Boolean
    Dim success = _DokuMan.DeleteDokumentCheckout(dokumentGUID)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  ''' <summary>
  ''' Forwards to DokumentAblegen and converts the returned API.Dokument into this layer's Dokument.
  ''' Returns Nothing when the API returns Nothing or when anything throws.
  ''' </summary>
  Public Function DokumentAblegen(dokumentGUID As String, firmenNr As Integer, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String) As Dokument
    _LastError = String.Empty

    Try
      Dim dok As API.Dokument = _DokuMan.DokumentAblegen(dokumentGUID, firmenNr, adresseKey, auftragKey, kategorieID, ordnerPfad)
      ' LastError is copied before the Nothing check so a Nothing result still carries the API's
      ' message.
      _LastError = _DokuMan.LastError

      If IsNothing(dok) Then Return Nothing

      Dim ret As New Dokument
      ' A new object is filled through the IDokument members rather than returning dok itself, so
      ' the caller receives this layer's type.
      Common.VB.Classes.Mapper.Map(Of API.IDokument, API.IDokument)(dok, ret, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      Return ret

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' refError is ByRef, so whatever the wrapped call writes into it reaches the COM caller.
  ''' LastError is filled separately as well.
  ''' </summary>
  Public Function DokumentAuschecken(dokumentGUID As String, programm As String, ByRef refError As String) As Boolean
    Dim success = _DokuMan.DokumentAuschecken(dokumentGUID, programm, refError)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  ''' <summary>
  ''' The default value of geaendertAm acts as a marker meaning no date was given.
  ''' </summary>
  Public Sub DokumentDateiAustauschen(dokumentGUID As String, dateipfad As String, Optional dateiname As String = "", Optional checkoutStatusPruefen As Boolean = True, Optional geaendertDurch As String = "", Optional geaendertAm As Date = #1/1/1900#)
    ' Called without geaendertAm, the comparison is True and _geaendertAm is Nothing. Called with
    ' any other date d, _geaendertAm.Value is d. Passing the marker date explicitly cannot be told
    ' apart from omitting the argument.
    Dim _geaendertAm As Date? = If(geaendertAm = #1/1/1900#, New Date?, geaendertAm)
    _DokuMan.DokumentDateiAustauschen(dokumentGUID, dateipfad, dateiname, checkoutStatusPruefen, geaendertDurch, _geaendertAm)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' The optional texts default to Nothing rather than empty strings, so the API receives Nothing
  ''' for each field the caller leaves out. erstelltAm uses the same marker conversion as
  ''' DokumentDateiAustauschen.
  ''' </summary>
  Public Function DokumentDatenAktualisieren(dokumentGUID As String, Optional bearbStatus As String = Nothing, Optional schlagworte As String = Nothing, Optional bezeichnung As String = Nothing, Optional beschreibung As String = Nothing, Optional dateiname As String = Nothing, Optional datenQuelle As String = Nothing, Optional erstelltDurch As String = Nothing, Optional erstelltAm As Date = #1/1/1900#) As Boolean
    _LastError = String.Empty

    Try
      Dim _erstelltAm As Date? = If(erstelltAm = #1/1/1900#, New Date?, erstelltAm)
      Dim success = _DokuMan.DokumentDatenAktualisieren(dokumentGUID, bearbStatus, schlagworte, bezeichnung, beschreibung, dateiname, datenQuelle, erstelltDurch, _erstelltAm)
      _LastError = _DokuMan.LastError

      Return success

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      ' False here means an exception was caught, not a result from the API; LastError then holds
      ' the exception text.
      Return False
    End Try

  End Function

  Public Function DokumentEditorOeffnen(dokumentGUID As String) As Boolean
    Dim success = _DokuMan.DokumentEditorOeffnen(dokumentGUID)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  ''' <summary>
  ''' The wrapped call's Integer result is returned as is, despite the local name success.
  ''' </summary>
  Public Function DokumenteDownloaden() As Integer
    Dim success = _DokuMan.DokumenteDownloaden()
    _LastError = _DokuMan.LastError

    Return success

  End Function

  Public Function DokumentEinchecken(dokumentGUID As String, ByRef refError As String) As Boolean
    Dim success = _DokuMan.DokumentEinchecken(dokumentGUID, refError)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  Public Sub DokumenteVonAdresseKopieren(firmenNr As Integer, fromAdresseKey As String, toAdresseKey As String)
    _DokuMan.DokumenteVonAdresseKopieren(firmenNr, fromAdresseKey, toAdresseKey)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub DokumenteVonAdresseLoeschen(firmenNr As Integer, adresseKey As String)
    _DokuMan.DokumenteVonAdresseLoeschen(firmenNr, adresseKey)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub DokumenteVonAuftragKopieren(firmenNr As Integer, fromAuftragKey As String, toAuftragKey As String)
    _DokuMan.DokumenteVonAuftragKopieren(firmenNr, fromAuftragKey, toAuftragKey)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub DokumenteVonAuftragLoeschen(firmenNr As Integer, auftragKey As String, adresseKey As String)
    _DokuMan.DokumenteVonAuftragLoeschen(firmenNr, auftragKey, adresseKey)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' All optional fields default to empty strings, except erstelltAm, which uses the marker-date
  ''' conversion. Returns the string from the API, or an empty string if anything throws.
  ''' </summary>
  Public Function DokumentHinzufuegen(firmenNr As Integer, dateipfad As String, kategorieID As String, bezeichnung As String, schlagworte As String, beschreibung As String, Optional auftragKey As String = "", Optional kundeID As String = "", Optional lieferantID As String = "", Optional architektID As String = "", Optional interessentID As String = "", Optional adresseID As String = "", Optional mitarbeiterID As String = "", Optional erstelltDurch As String = "", Optional erstelltAm As Date = #1/1/1900#, Optional dateiname As String = "", Optional ordnerPfad As String = "", Optional bearbStatus As String = "", Optional datenQuelle As String = "", Optional dokumentGUID As String = "") As String
    _LastError = String.Empty

    Try
      Dim _erstelltAm As Date? = If(erstelltAm = #1/1/1900#, New Date?, erstelltAm)
      ' The returned value comes from the API, not from the dokumentGUID argument, which is
      ' forwarded as given, including its empty default.
      Dim dokumentGUID_neu = _DokuMan.DokumentHinzufuegen(firmenNr, dateipfad, kategorieID, bezeichnung, schlagworte, beschreibung, auftragKey, kundeID, lieferantID, architektID, interessentID, adresseID, mitarbeiterID, erstelltDurch, _erstelltAm, dateiname, ordnerPfad, bearbStatus, datenQuelle, dokumentGUID)
      _LastError = _DokuMan.LastError

      Return dokumentGUID_neu

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return String.Empty
    End Try

  End Function

  Public Function DokumentInVerzeichnisLoeschen(dokumentGUID As String, verzeichnisGUID As String) As Boolean
    Dim success = _DokuMan.DokumentInVerzeichnisLoeschen(dokumentGUID, verzeichnisGUID)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  ''' <summary>
  ''' Same conversion and Nothing handling as DokumentAblegen, applied to the document returned by
  ''' DokumentKopieren.
  ''' </summary>
  Public Function DokumentKopieren(sourceDokumentGUID As String, destFirmenNr As Integer, destAdresseKey As String, destAuftragKey As String, destKategorieID As String, destOrdnerPfad As String) As Dokument
    _LastError = String.Empty

    Try
      Dim dok As API.Dokument = _DokuMan.DokumentKopieren(sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)
      _LastError = _DokuMan.LastError

      If IsNothing(dok) Then Return Nothing

      Dim ret As New Dokument
      Common.VB.Classes.Mapper.Map(Of API.IDokument, API.IDokument)(dok, ret, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      Return ret

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' The Integer from the wrapped call is returned unchanged.
  ''' </summary>
  Public Function DokumentUeberallLoeschen(dokumentGUID As String) As Integer
    Dim success = _DokuMan.DokumentUeberallLoeschen(dokumentGUID)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  Public Sub DokumentUploaden(firmenNr As Integer, dokumentGUID As String, geraeteID As String, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String)
    _DokuMan.DokumentUploaden(firmenNr, dokumentGUID, geraeteID, adresseKey, auftragKey, kategorieID, ordnerPfad)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' Same pattern as DokumentKopieren, with sourceVerzeichnisGUID forwarded alongside the
  ''' destination values.
  ''' </summary>
  Public Function DokumentVerschieben(sourceDokumentGUID As String, sourceVerzeichnisGUID As String, destFirmenNr As Integer, destAdresseKey As String, destAuftragKey As String, destKategorieID As String, destOrdnerPfad As String) As Dokument
    _LastError = String.Empty

    Try
      Dim dok As API.Dokument = _DokuMan.DokumentVerschieben(sourceDokumentGUID, sourceVerzeichnisGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)
      _LastError = _DokuMan.LastError

      If IsNothing(dok) Then Return Nothing

      Dim ret As New Dokument
      Common.VB.Classes.Mapper.Map(Of API.IDokument, API.IDokument)(dok, ret, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      Return ret

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' refError is passed by reference straight through, as in DokumentAuschecken, and LastError is
  ''' copied afterwards.
  ''' </summary>
  Public Function DokumentZuruecksetzen(dokumentGUID As String, ByRef refError As String) As Boolean
    Dim success = _DokuMan.DokumentZuruecksetzen(dokumentGUID, refError)
    _LastError = _DokuMan.LastError

    Return success

  End Function

  ''' <summary>
  ''' Builds a fresh DokumentCheckoutList by copying each API checkout. On any exception the list is
  ''' empty, so an empty result alone does not show whether an error occurred; check LastError.
  ''' </summary>
  Public Function GetAlleDokumentCheckouts() As DokumentCheckoutList
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetAlleDokumentCheckouts()
      _LastError = _DokuMan.LastError

      Dim checkouts = New DokumentCheckoutList()
      ' If the API returns Nothing, For Each throws a NullReferenceException. The catch then
      ' replaces the API's LastError with that exception's message and returns an empty list.
      For Each elem In restResult
        Dim checkout = New DokumentCheckout()
        Common.VB.Classes.Mapper.Map(Of API.IDokumentCheckout, API.IDokumentCheckout)(elem, checkout, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        checkouts.Add(checkout)
      Next

      Return checkouts

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New DokumentCheckoutList()
    End Try

  End Function

  ''' <summary>
  ''' Same copy loop and error handling as GetAlleDokumentCheckouts, producing Kategorie items.
  ''' </summary>
  Public Function GetAlleKategorien() As KategorieList
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetAlleKategorien()
      _LastError = _DokuMan.LastError

      Dim kategorien = New KategorieList()
      For Each elem In restResult
        Dim kategorie = New Kategorie()
        Common.VB.Classes.Mapper.Map(Of API.IKategorie, API.IKategorie)(elem, kategorie, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        kategorien.Add(kategorie)
      Next

      Return kategorien

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New KategorieList()
    End Try

  End Function

  ''' <summary>
  ''' Identical to GetAlleKategorien except for the wrapped method it calls.
  ''' </summary>
  Public Function GetAlleVorlagenKategorien() As KategorieList
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetAlleVorlagenKategorien()
      _LastError = _DokuMan.LastError

      Dim kategorien = New KategorieList()
      For Each elem In restResult
        Dim kategorie = New Kategorie()
        Common.VB.Classes.Mapper.Map(Of API.IKategorie, API.IKategorie)(elem, kategorie, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        kategorien.Add(kategorie)
      Next

      Return kategorien

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New KategorieList()
    End Try

  End Function

  ''' <summary>
  ''' Returns the path string from the API unchanged; nothing here checks that the file exists.
  ''' </summary>
  Public Function GetAusgecheckteDokumentDatei(dokumentGUID As String) As String
    Dim dateipfad = _DokuMan.GetAusgecheckteDokumentDatei(dokumentGUID)
    _LastError = _DokuMan.LastError

    Return dateipfad

  End Function

  ''' <summary>
  ''' Maps the single checkout into a new DokumentCheckout. On exception it returns Nothing, unlike
  ''' the list getters, which return an empty list.
  ''' </summary>
  Public Function GetDokumentCheckout(dokumentGUID As String) As DokumentCheckout
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetDokumentCheckout(dokumentGUID)
      _LastError = _DokuMan.LastError

      Dim checkout = New DokumentCheckout()
      Common.VB.Classes.Mapper.Map(Of API.IDokumentCheckout, API.IDokumentCheckout)(restResult, checkout, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      Return checkout

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return Nothing
    End Try

  End Function

  Public Function GetDokumentDatei(dokumentGUID As String) As String
    Dim dateipfad = _DokuMan.GetDokumentDatei(dokumentGUID)
    _LastError = _DokuMan.LastError

    Return dateipfad

  End Function

  ''' <summary>
  ''' Conversion runs in both directions. The COM-side filter is first copied into a new
  ''' API.DokumentSuchFilter, then each returned API document is copied into this layer's Dokument.
  ''' Both Boolean flags are forwarded unchanged.
  ''' </summary>
  Public Function GetDokumente(filter As DokumentSuchFilter, volltextEinlesen As Boolean, ordnerPfadErmitteln As Boolean) As DokumentList
    _LastError = String.Empty

    Try
      Dim _filter As New API.DokumentSuchFilter
      ' Copying into a fresh API filter means the wrapped call receives an API.DokumentSuchFilter,
      ' never the caller's object itself.
      Common.VB.Classes.Mapper.Map(Of API.IDokumentSuchFilter, API.IDokumentSuchFilter)(filter, _filter, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

      Dim restResult = _DokuMan.GetDokumente(_filter, volltextEinlesen, ordnerPfadErmitteln)
      _LastError = _DokuMan.LastError

      Dim dokumente = New DokumentList()
      For Each elem In restResult
        Dim dokument = New Dokument()
        Common.VB.Classes.Mapper.Map(Of API.IDokument, API.IDokument)(elem, dokument, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        dokumente.Add(dokument)
      Next

      Return dokumente

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New DokumentList()
    End Try

  End Function

  ''' <summary>
  ''' Same result copying as GetDokumente. sqlCond is forwarded as given, with no change or check in
  ''' this class.
  ''' </summary>
  Public Function GetDokumenteBySQL(sqlCond As String, volltextEinlesen As Boolean, ordnerPfadErmitteln As Boolean) As DokumentList
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetDokumenteBySQL(sqlCond, volltextEinlesen, ordnerPfadErmitteln)
      _LastError = _DokuMan.LastError

      Dim dokumente = New DokumentList()
      For Each elem In restResult
        Dim dokument = New Dokument()
        Common.VB.Classes.Mapper.Map(Of API.IDokument, API.IDokument)(elem, dokument, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        dokumente.Add(dokument)
      Next

      Return dokumente

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New DokumentList()
    End Try

  End Function

  ''' <summary>
  ''' The filter is copied into a new API.KategorieSuchFilter before the call, then the results are
  ''' copied into Kategorie items. GetUnterkategorien does the same against its own wrapped method.
  ''' </summary>
  Public Function GetHauptkategorien(filter As KategorieSuchFilter) As KategorieList
    _LastError = String.Empty

    Try
      Dim _filter As New API.KategorieSuchFilter
      Common.VB.Classes.Mapper.Map(Of API.IKategorieSuchFilter, API.IKategorieSuchFilter)(filter, _filter, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

      Dim restResult = _DokuMan.GetHauptkategorien(_filter)
      _LastError = _DokuMan.LastError

      Dim kategorien = New KategorieList()
      For Each elem In restResult
        Dim kategorie = New Kategorie()
        Common.VB.Classes.Mapper.Map(Of API.IKategorie, API.IKategorie)(elem, kategorie, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        kategorien.Add(kategorie)
      Next

      Return kategorien

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New KategorieList()
    End Try

  End Function

  ''' <summary>
  ''' Returns Nothing in two cases: when the API returns Nothing (LastError then holds the API's
  ''' message) and when something throws.
  ''' </summary>
  Public Function GetKategorie(kategorieID As String) As Kategorie
    _LastError = String.Empty

    Try
      Dim restResult = _DokuMan.GetKategorie(kategorieID)
      _LastError = _DokuMan.LastError

      If IsNothing(restResult) Then Return Nothing

      Dim kategorie = New Kategorie()
      Common.VB.Classes.Mapper.Map(Of API.IKategorie, API.IKategorie)(restResult, kategorie, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      Return kategorie

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' The icon path string from the API is returned as is.
  ''' </summary>
  Public Function GetKategorieIconDatei(kategorieID As String) As String
    Dim dateipfad = _DokuMan.GetKategorieIconDatei(kategorieID)
    _LastError = _DokuMan.LastError

    Return dateipfad

  End Function

  Public Function GetUnterkategorien(filter As KategorieSuchFilter) As KategorieList
    _LastError = String.Empty

    Try
      Dim _filter As New API.KategorieSuchFilter
      Common.VB.Classes.Mapper.Map(Of API.IKategorieSuchFilter, API.IKategorieSuchFilter)(filter, _filter, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

      Dim restResult = _DokuMan.GetUnterkategorien(_filter)
      _LastError = _DokuMan.LastError

      Dim kategorien = New KategorieList()
      For Each elem In restResult
        Dim kategorie = New Kategorie()
        Common.VB.Classes.Mapper.Map(Of API.IKategorie, API.IKategorie)(elem, kategorie, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        kategorien.Add(kategorie)
      Next

      Return kategorien

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New KategorieList()
    End Try

  End Function

  ''' <summary>
  ''' Same filter-then-results conversion as GetDokumente, using VerzeichnisSuchFilter and
  ''' Verzeichnis items.
  ''' </summary>
  Public Function GetVerzeichnisse(filter As VerzeichnisSuchFilter) As VerzeichnisList
    _LastError = String.Empty

    Try
      Dim _filter As New API.VerzeichnisSuchFilter
      Common.VB.Classes.Mapper.Map(Of API.IVerzeichnisSuchFilter, API.IVerzeichnisSuchFilter)(filter, _filter, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

      Dim restResult = _DokuMan.GetVerzeichnisse(_filter)
      _LastError = _DokuMan.LastError

      Dim verzeichnisse = New VerzeichnisList()
      For Each elem In restResult
        Dim verzeichnis = New Verzeichnis()
        Common.VB.Classes.Mapper.Map(Of API.IVerzeichnis, API.IVerzeichnis)(elem, verzeichnis, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
        verzeichnisse.Add(verzeichnis)
      Next

      Return verzeichnisse

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New VerzeichnisList()
    End Try

  End Function

  ''' <summary>
  ''' Returns the ID string the API returns, not the hauptkategorieID argument.
  ''' </summary>
  Public Function HauptkategorieSpeichern(hauptkategorieID As String, bezeichnung As String, nurTextErlaubt As Boolean, iconFilePath As String, istIntern As Boolean, istVorlage As Boolean, Optional adressgruppenCodexIDs As String = "") As String
    Dim _hauptkategorieID = _DokuMan.HauptkategorieSpeichern(hauptkategorieID, bezeichnung, nurTextErlaubt, iconFilePath, istIntern, istVorlage, adressgruppenCodexIDs)
    _LastError = _DokuMan.LastError

    Return _hauptkategorieID

  End Function

  ''' <summary>
  ''' Passes the connection and user values to the wrapped instance. As with the other
  ''' pass-throughs, a reported failure shows only in LastError, and an exception reaches the
  ''' caller.
  ''' </summary>
  Public Sub Init(dbServerName As String, dbUserName As String, dbPassword As String, angemeldeterUser As String, velvelorBenutzerNr As Integer, appName As String)
    _DokuMan.Init(dbServerName, dbUserName, dbPassword, angemeldeterUser, velvelorBenutzerNr, appName)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' Returns the ID string the API returns, not the unterkategorieID argument.
  ''' </summary>
  Public Function UnterkategorieSpeichern(hauptkategorieID As String, unterkategorieID As String, bezeichnung As String, iconFilePath As String, istIntern As Boolean, istVorlage As Boolean) As String
    Dim _unterkategorieID = _DokuMan.UnterkategorieSpeichern(hauptkategorieID, unterkategorieID, bezeichnung, iconFilePath, istIntern, istVorlage)
    _LastError = _DokuMan.LastError

    Return _unterkategorieID

  End Function

  ''' <summary>
  ''' The wrapped call's String result is returned unchanged, despite the local name success.
  ''' </summary>
  Public Function UnterschriftenDokumentUploaden(dokumentGUID As String, kannUnterschriebenWerdenBis As Date, firmenNr As Integer, adresseKey As String, auftragKey As String, kategorieID As String, ordnerPfad As String) As String
    Dim success = _DokuMan.UnterschriftenDokumentUploaden(dokumentGUID, kannUnterschriebenWerdenBis, firmenNr, adresseKey, auftragKey, kategorieID, ordnerPfad)
    _LastError = _DokuMan.LastError

    Return success
  End Function

  ''' <summary>
  ''' mitarbeiterGUIDs is a single String forwarded as is; no splitting into separate GUIDs is done
  ''' here.
  ''' </summary>
  Public Sub DokumentUploadenZuCodexAppPro(dokumentGUID As String, mitarbeiterGUIDs As String)
    _DokuMan.DokumentUploadenZuCodexAppPro(dokumentGUID, mitarbeiterGUIDs)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' The FuerAlle variants take only the document GUID and otherwise follow the same pass-through
  ''' pattern.
  ''' </summary>
  Public Sub DokumentUploadenZuCodexAppProFuerAlle(dokumentGUID As String)
    _DokuMan.DokumentUploadenZuCodexAppProFuerAlle(dokumentGUID)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub DokumentEntfernenVonCodexAppPro(dokumentGUID As String, mitarbeiterGUIDs As String)
    _DokuMan.DokumentEntfernenVonCodexAppPro(dokumentGUID, mitarbeiterGUIDs)
    _LastError = _DokuMan.LastError

  End Sub

  Public Sub DokumentEntfernenVonCodexAppProFuerAlle(dokumentGUID As String)
    _DokuMan.DokumentEntfernenVonCodexAppProFuerAlle(dokumentGUID)
    _LastError = _DokuMan.LastError

  End Sub

  ''' <summary>
  ''' Copies the API's List(Of String) into a StringList for the COM caller. A Nothing result throws
  ''' inside For Each and ends as an empty list, with that exception's message in LastError.
  ''' </summary>
  Public Function GetMitarbeiterGUIDsByDokumentGUID(dokumentGUID As String) As StringList
    _LastError = String.Empty

    Try
      Dim restResult As List(Of String) = _DokuMan.GetMitarbeiterGUIDsByDokumentGUID(dokumentGUID)
      _LastError = _DokuMan.LastError

      Dim strList = New StringList()
      For Each elem As String In restResult
        strList.Add(elem)
      Next

      Return strList

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New StringList()
    End Try

  End Function

  ''' <summary>
  ''' Mirror of GetMitarbeiterGUIDsByDokumentGUID, looking up document GUIDs for one mitarbeiterGUID
  ''' with the same copy and error handling.
  ''' </summary>
  Public Function GetDokumentGUIDsByMitarbeiterGUID(mitarbeiterGUID As String) As StringList
    _LastError = String.Empty

    Try
      Dim restResult As List(Of String) = _DokuMan.GetDokumentGUIDsByMitarbeiterGUID(mitarbeiterGUID)
      _LastError = _DokuMan.LastError

      Dim strList = New StringList()
      For Each elem As String In restResult
        strList.Add(elem)
      Next

      Return strList

    Catch ex As Exception
      _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
      Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")

      Return New StringList()
    End Try

  End Function

#End Region

End Class
End Namespace
