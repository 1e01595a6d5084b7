' Supplies the lookup and user-choice functions that AttachCallbacks stores as delegates on
' Utils.CodexSSt properties. They translate this application's addresses, employees and projects
' into CodexSSt.Adresse and CodexSSt.Auftrag objects. Lookups by key split the key string into a
' group or repair prefix and a number, then query through a new DataAccess set to the requested
' company. Two of the functions instead forward to a DokManImplCallbacks object, which is created
' on first use and then shared.
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Data.Entities
Imports Dokumentenmanagement
Imports Dokumentenmanagement.Interfaces
Imports Dokumentenmanagement.Utils
Imports System.Windows

Namespace Classes
  
  Public Class CodexSStCallbacks
    
    #Region "Properties"
    ''' <summary>
    ''' Created on first read from the current AppSettings connection data and document path, then
    ''' kept, because this class never resets the field. Later changes to AppSettings do not reach
    ''' the existing instance.
    ''' </summary>
    Private Shared ReadOnly Property DokManImplCallbacks() As Dokumentenmanagement.API.Impl.DokManImplCallbacks
      Get
        If IsNothing(_DokManImplCallbacks) Then
          With AppSettings.Instance
            _DokManImplCallbacks = New Dokumentenmanagement.API.Impl.DokManImplCallbacks(.DataAccess.Server, .DataAccess.User, .DataAccess.Password,
                                                                            .VelvelorDokuPath)
          End With
        End If
        Return _DokManImplCallbacks
      End Get
    End Property
    Private Shared _DokManImplCallbacks As Dokumentenmanagement.API.Impl.DokManImplCallbacks
    
    #End Region
    
    #Region "'Public Functions'"

    ''' <summary>
    ''' Each assignment overwrites whatever delegate that CodexSSt property held before, so the last
    ''' caller to attach wins.
    ''' </summary>
    Public Shared Sub AttachCallbacks()
      Utils.CodexSSt.CallbackGetAdresseByKey = AddressOf GetAdresseByKey
      Utils.CodexSSt.CallbackGetAdresseKeyByUserChoice = AddressOf GetAdresseKeyByUserChoice
      Utils.CodexSSt.CallbackGetAuftragByKey = AddressOf GetAuftragByKey
      Utils.CodexSSt.CallbackGetAuftragKeyByUserChoice = AddressOf GetAuftragKeyByUserChoice
      Utils.CodexSSt.CallbackCreateViewStateManager = AddressOf CreateViewStateManager
      Utils.CodexSSt.CallbackGetAdresseKeyByAuftragKey = AddressOf GetAdresseKeyByAuftragKey
      Utils.CodexSSt.CallbackWriteImportProtocolEntry = AddressOf WriteImportProtocolEntry      
    End Sub

    Public Shared Function CreateViewStateManager() As IViewStateManager
      Return New ViewStateManagerAdapter(AppSettings.Instance.ComputerUserSettings)
    End Function

    Public Shared Function GetAdresseByKey(pintFirmenNr As Integer, pstrAdresseKey As String, ByRef prefstrErrMsg As String) As CodexSSt.Adresse
      ' The key is a group prefix plus a number: if FromAdresseKey yields "MA" for "MA123", then
      ' Mid(key, 3) gives "123".
      Dim lstrAdressgruppe As String = CodexSSt.AdressgruppenCodexID.FromAdresseKey(pstrAdresseKey)
      Dim lstrNr As String = Mid(pstrAdresseKey, lstrAdressgruppe.Length + 1)
      Dim lenuAdressgruppe As EnumAdressgruppe = Common.VB.Data.Entities.Adresse.GetAdressgruppe(lstrAdressgruppe)
      Dim lobjDataAccess As New Common.VB.Classes.DataAccess
      'Ordner,Preise,Dokumente und Text sind nicht notwendig, daher wird nur eine Kopie der DB-Verbindung erzeugt.
      lobjDataAccess.Copy(AppSettings.Instance.DataAccess)
      ' The company number is set only on the local instance, so AppSettings.Instance.DataAccess
      ' keeps its own company.
      lobjDataAccess.FirmenNr = pintFirmenNr
      Dim lobjAdresse As Common.VB.Data.Entities.Adresse = Nothing
      ' The MA group is read as a Mitarbeiter, and its fields are moved into an Adresse with
      ' Nummer becoming KundenNr, so the mapping below handles both cases alike.
      If lstrAdressgruppe = "MA" Then
        Dim lMa As Mitarbeiter = Global.Data.GetMitarbeiterByNr(lobjDataAccess, lstrNr, prefstrErrMsg)
        If Not IsNothing(lMa) Then
          lobjAdresse = New Common.VB.Data.Entities.Adresse With {
                                             .KundenNr = lMa.Nummer,
                                             .Name1 = lMa.Name1,
                                             .Ort = lMa.Ort,
                                             .PLZ1 = lMa.PLZ1,
                                             .PLZ2 = lMa.PLZ2,
                                             .Postfach = lMa.Postfach,
                                             .Straße = lMa.Strasse}
        End If
      Else
        lobjAdresse = Global.Data.GetAdresseByNr(lobjDataAccess, lstrNr, lenuAdressgruppe, prefstrErrMsg)
      End If

      Dim lobjAdresse_CS As CodexSSt.Adresse
      ' A non-empty error message wins over any address found: the result is then Nothing, just as
      ' for a lookup that found nothing.
      If Not String.IsNullOrEmpty(prefstrErrMsg) Then
        lobjAdresse_CS = Nothing 'bei Fehler immer Nothing zurückgeben.
      Else
        If IsNothing(lobjAdresse) Then
          lobjAdresse_CS = Nothing
        Else
          lobjAdresse_CS = New CodexSSt.Adresse With {
                                                    .AdressgruppeCodexID = lstrAdressgruppe,
                                                    .CodexID = lobjAdresse.KundenNr,
                                                    .Name = lobjAdresse.Name1VornameVorNachname,
                                                    .Ort = lobjAdresse.Ort,
                                                    .PLZ = lobjAdresse.PLZ,
                                                    .Strasse = lobjAdresse.Straße}
        End If
      End If

      Return lobjAdresse_CS
    End Function

    Public Shared Function GetAdresseKeyByAuftragKey(pintFirmenNr As Integer, pstrAuftragKey As String, ByRef prefstrErrMsg As String) As String
      Return DokManImplCallbacks.GetAdresseKeyByAuftragKey(pintFirmenNr, pstrAuftragKey, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' For "MA", the employee search result is prefixed with "MA" to form an address key, e.g. "17"
    ''' becomes "MA17", and an empty result stays "". Any other group value opens the general
    ''' address search, whose result is returned as is; pstrAdressgruppe is not passed to it.
    ''' </summary>
    Public Shared Function GetAdresseKeyByUserChoice(pstrAdressgruppe As String) As String
      If pstrAdressgruppe = "MA" Then
        Dim lstrMaNr As String = SuchMaskenService.Instance.MitarbeiterSuche(False)
        Return If(String.IsNullOrEmpty(lstrMaNr), "", "MA" & lstrMaNr)
      Else
        Return SuchMaskenService.Instance.AdressSuche(False)
      End If
    End Function

    Public Shared Function GetAuftragByKey(pintFirmenNr As Integer, pstrAuftragKey As String,
                                           ByRef prefstrErrMsg As String) As CodexSSt.Auftrag
      ' The first character marks the kind and is always dropped: "R4711" is a repair with number
      ' "4711", while any other first character, as in "P100", gives a non-repair with number
      ' "100".
      Dim lblnIstRepararur As Boolean = Left(pstrAuftragKey, 1) = "R"
      Dim lstrNr As String = Mid(pstrAuftragKey, 2)
      Dim lobjDataAccess As New Common.VB.Classes.DataAccess
      'Ordner,Preise,Dokumente und Text sind nicht notwendig, daher wird nur eine Kopie der DB-Verbindung erzeugt.
      lobjDataAccess.Copy(AppSettings.Instance.DataAccess)
      lobjDataAccess.FirmenNr = pintFirmenNr
      Dim lobjAuftrag As IVormaske = Global.Data.GetProjektByNr(lobjDataAccess, lstrNr, lblnIstRepararur, prefstrErrMsg)

      Dim lobjAuftrag_CS As CodexSSt.Auftrag
      If Not String.IsNullOrEmpty(prefstrErrMsg) Then
        lobjAuftrag_CS = Nothing 'bei Fehler immer Nothing zurückgeben.
      Else
        If IsNothing(lobjAuftrag) Then
          lobjAuftrag_CS = Nothing
        Else
          ' HNr is split the same way: its first character becomes the address group and the rest
          ' the address number, e.g. "K200" gives group "K" and number "200".
          lobjAuftrag_CS = New CodexSSt.Auftrag With {.CodexID = lobjAuftrag.PrjRepNr,
                                                      .Reparatur = lobjAuftrag.IstReparatur,
                                                      .Suchbegriff = lobjAuftrag.Suchbegriff,
                                                      .AdresseCodexID = Mid(lobjAuftrag.HNr, 2),
                                                      .AdressgruppeCodexID = Left(lobjAuftrag.HNr, 1)}
        End If
      End If

      Return lobjAuftrag_CS
    End Function

    Public Shared Function GetAuftragKeyByUserChoice(pstrAdresseKey As String) As String
      ' Same split as in GetAdresseByKey; group and number are then passed separately to the
      ' project/repair search.
      Dim lstrAdressgruppe As String = CodexSSt.AdressgruppenCodexID.FromAdresseKey(pstrAdresseKey)
      Dim lstrNr As String = Mid(pstrAdresseKey, lstrAdressgruppe.Length + 1)

      Return SuchMaskenService.Instance.ProjektReparaturSuche(False, lstrAdressgruppe, lstrNr)
    End Function

    Public Shared Sub WriteImportProtocolEntry(pintFirmenNr As Integer, pstrAuftragKey As String,
                                               pstrDokuDateiPfad As String, pstrDokuBezeichnung As String,
                                               ByRef prefstrErrMsg As String)

      ' Forwards everything unchanged; prefstrErrMsg is passed ByRef, so whatever the shared
      ' instance writes there reaches the caller.
      DokManImplCallbacks.WriteImportProtocolEntry(pintFirmenNr, pstrAuftragKey, pstrDokuDateiPfad, pstrDokuBezeichnung,
                                                   prefstrErrMsg)
      
    End Sub
		
    #End Region

  End Class
End Namespace
