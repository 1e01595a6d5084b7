' AppSettings holds application-wide shared state for the planner. Some members are plain
' auto-properties, and some only forward to CommonPlanBZP GlobalSettings or GlobalData. Others
' load lazily from PlanData.ProjektData, ini files or the device interface on first read and cache
' the result in a private field until it is assigned again. The Arbeitsauftraege getter joins work
' orders with their documents and rubrics, and it reloads Rubriken as part of that. Values read
' from calsavex.ini need VelvelorPathServer to be set first, and RegKeyCode needs DataAccess.
' CustomTemplateSelector gives holiday date buttons in a Telerik calendar a special template.
Imports System.Collections.ObjectModel
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports Calvario.AppLicenseCheck.Contract
Imports CommonPlanBZP.DataObjects
Imports DataObjects
Imports Dokumentenmanagement.API
Imports LIC_Check_Interfaces
Imports ViewModels

Partial Public Class AppSettings


  Public Shared Property AppLicenseChecker() As IAppLicenseChecker

  Public Shared Property DokuMan As IDokumentenmanagement

  Private Shared _Rubriken As List(Of RubrikViewModel)
  ''' <summary>
  ''' Loaded from ProjektData on the first read while the field is Nothing, with each rubric wrapped
  ''' in a RubrikViewModel. Assigning Nothing makes the next read reload it.
  ''' </summary>
  Public Shared Property Rubriken() As List(Of RubrikViewModel)
    Get
      If IsNothing(_Rubriken) Then
        Dim alleRubriken = PlanData.ProjektData.GetDataArbAufRubriken()
        _Rubriken = alleRubriken.Select(Function(r) New RubrikViewModel(r)).ToList
      End If
      Return _Rubriken
    End Get
    Set(value As List(Of RubrikViewModel))
      _Rubriken = value
    End Set
  End Property
  Private Shared _AlleRechnungen As List(Of Common.VB.Data.Entities.RechausRechnung)
  ''' <summary>
  ''' Has no lazy load, so it stays Nothing until a caller assigns a list.
  ''' </summary>
  Public Shared Property AlleRechnungen() As List(Of Common.VB.Data.Entities.RechausRechnung)
    Get
      Return _AlleRechnungen
    End Get
    Set(value As List(Of Common.VB.Data.Entities.RechausRechnung))
      _AlleRechnungen = value
    End Set
  End Property
  Private Shared _Arbeitsauftraege As List(Of ArbeitsauftragViewModel)
  ''' <summary>
  ''' On the first read this loads all work orders and wraps them, then fetches their documents in
  ''' one query for the distinct document GUIDs. It links each work order to its document and then
  ''' to its rubric by GUID. A work order with no matching document or rubric keeps Nothing there,
  ''' because FirstOrDefault returns Nothing when nothing matches.
  ''' </summary>
  Public Shared Property Arbeitsauftraege() As List(Of ArbeitsauftragViewModel)
    Get
      If IsNothing(_Arbeitsauftraege) Then
        Dim alleAAs = PlanData.ProjektData.GetDataArbeitsauftraege()
        _Arbeitsauftraege = alleAAs.Select(Function(a) New ArbeitsauftragViewModel(a)).ToList
        '   Alle Dokumente für Arbeitsaufträge ermitteln
        Dim dokumentGUIDs = alleAAs.Select(Function(a) a.DokumentGUID).Distinct.ToList
        Dim alleDokus = PlanData.ProjektData.GetDataDmsDokumenteByDokumentGUIDs(dokumentGUIDs)
        ' If several documents share a GUID, the first one returned wins.
        _Arbeitsauftraege.ForEach(Sub(a) a.Dokument = alleDokus.FirstOrDefault(Function(d) d.DokumentGUID = a.DokumentGUID))
        ' Clearing the rubric cache makes the Rubriken getter used in the next loop reload from
        ' the data source, so the rubrics are as current as the work orders just read. The getter
        ' runs once per work order but queries only on the first call, because it caches the
        ' result again.
        _Rubriken = Nothing
        _Arbeitsauftraege.ForEach(Sub(a)
                                    a.Rubrik = Rubriken.FirstOrDefault(Function(r) r.ArbAufRubrikGUID = a.ArbAufRubrikGUID)
                                  End Sub)
      End If
      Return _Arbeitsauftraege
    End Get
    Set(value As List(Of ArbeitsauftragViewModel))
      _Arbeitsauftraege = value
    End Set
  End Property
  Private Shared _ArbeitsauftraegeTermine As List(Of Common.VB.Data.Entities.ArbAufTermin)
  ''' <summary>
  ''' Cached as raw entities with no view-model wrapping. Assigning Nothing forces a reload.
  ''' </summary>
  Public Shared Property ArbeitsauftraegeTermine() As List(Of Common.VB.Data.Entities.ArbAufTermin)
    Get
      If IsNothing(_ArbeitsauftraegeTermine) Then
        _ArbeitsauftraegeTermine = PlanData.ProjektData.GetDataArbAufTermine()
      End If
      Return _ArbeitsauftraegeTermine
    End Get
    Set(value As List(Of Common.VB.Data.Entities.ArbAufTermin))
      _ArbeitsauftraegeTermine = value
    End Set
  End Property

  ''' <summary>
  ''' Has no storage of its own: reads and writes go straight to GlobalSettings, so other code that
  ''' uses GlobalSettings sees the same value.
  ''' </summary>
  Public Shared Property AppName() As String
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.AppName
    End Get
    Set(ByVal value As String)
      CommonPlanBZP.Classes.GlobalSettings.AppName = value
    End Set
  End Property

  Public Shared Property BauleiterNummer() As String

  ''' <summary>
  ''' List properties initialised this way start empty rather than Nothing and are filled by other
  ''' code.
  ''' </summary>
  Public Shared Property Bauphasen() As List(Of DataObjectBauphase) = New List(Of DataObjectBauphase)

  Private Shared _BenutzeOutlook As Boolean? = Nothing
  Public Shared ReadOnly Property BenutzeOutlook() As Boolean
    Get
      If Not _BenutzeOutlook.HasValue Then
        Dim benutzeOutlookStr = Common.VB.Classes.IniFileHelper.ReadFromIni("Sonstiges", "BenutzeOutlook", "", VelvelorPathServer + "calsavex.ini")
        ' Only the exact value "0" turns Outlook off. A missing entry, an empty value or any other
        ' text means True. The result is read once, so VelvelorPathServer must be set before the
        ' first access.
        _BenutzeOutlook = Not String.Equals(benutzeOutlookStr, "0")
      End If
      Return _BenutzeOutlook.Value
    End Get
  End Property


  Public Shared ReadOnly Property ConnectionString_SQLClient() As String
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.ConnectionString_SQLClient
    End Get
  End Property

  Public Shared Property curDefault() As System.Windows.Input.Cursor

  Public Shared Property DataAccess() As Common.VB.Classes.DataAccess
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.DataAccess
    End Get
    Set(ByVal value As Common.VB.Classes.DataAccess)
      CommonPlanBZP.Classes.GlobalSettings.DataAccess = value
    End Set
  End Property

  Private Shared _DeviceList As List(Of DataObjectDevice)
  ''' <summary>
  ''' Devices are only queried when the old apps are registered. Otherwise an empty list is cached.
  ''' Any outcome is cached, including a failed call, so there is no retry until DeviceList is set
  ''' to Nothing.
  ''' </summary>
  Public Shared Property DeviceList() As List(Of DataObjectDevice)
    Get
      If IsNothing(_DeviceList) Then
        _DeviceList = New List(Of DataObjectDevice)
        If EvdaVelInterface.Instance.AlteAppsRegistriert Then
          Dim strDeviceListFile As String = Common.VB.Classes.PathHelper.GetTempPath + "\Synchro\devicelist.xml"

          If (IO.File.Exists(strDeviceListFile)) Then
            ' Any leftover XML from an earlier run is removed, so that a failed call cannot make
            ' an old device list be read.
            IO.File.Delete(strDeviceListFile)
          End If
          'Abrufen der Device-List
          Dim intDeviceListReturn As Integer = InterfacePhotoApp.GetDeviceListApp(If(EvdaVelInterface.Instance.AlteNeueDokuAppRegistriert, "O", "K"), strDeviceListFile)
          If (intDeviceListReturn = InterfacePhotoApp.ReturnValues.XMLCreated) Then
            If IO.File.Exists(strDeviceListFile) Then
              XML.ReadXMLDeviceList(strDeviceListFile, _DeviceList)
            End If
          ElseIf (intDeviceListReturn = InterfacePhotoApp.ReturnValues.DeviceListEmpty) Then
            'No Device -> kein Fehler!
          Else
            ' Any other return code shows its text in a message box and leaves the cached list
            ' empty.
            MessageBox.Show("Laden der Geräteliste fehlgeschlagen." & vbNewLine & "Fehlercode: " & InterfacePhotoApp.GetReturnValueString(intDeviceListReturn), "WinPlaner - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Exclamation)
          End If
        End If
      End If
      Return _DeviceList
    End Get
    Set(value As List(Of DataObjectDevice))
      _DeviceList = value
    End Set
  End Property
  Public Shared Property DokuManSrv() As DokuManService

  Public Shared Property DragEventFromScheduleViewWochenplan As Boolean
  Public Shared Property DragEventFromDataGridProjekt As Boolean
  Public Shared Property DragEventFromDataGridMitarbeiter As Boolean
  Public Shared Property DragEventFromDataGridFahrzeugMaschine As Boolean


  Private Shared _Einstellungen As Einstellungen
  ''' <summary>
  ''' A single Einstellungen instance is created on first read. The property is read-only, so
  ''' callers cannot replace it.
  ''' </summary>
  Public Shared ReadOnly Property Einstellungen() As Einstellungen
    Get
      If IsNothing(_Einstellungen) Then
        _Einstellungen = New Einstellungen()
      End If
      Return _Einstellungen
    End Get
  End Property


  Public Shared Property Fahrzeuge() As List(Of DataObjectFahrzeugMaschine) = New List(Of DataObjectFahrzeugMaschine)

  ''' <summary>
  ''' Holidays live in GlobalData. PlanBZPData.IsFeiertag, used by CustomTemplateSelector, is a
  ''' separate call.
  ''' </summary>
  Public Shared Property Feiertage() As List(Of DataObjectFeiertag)
    Get
      Return CommonPlanBZP.Classes.GlobalData.Feiertage
    End Get
    Set(ByVal value As List(Of DataObjectFeiertag))
      CommonPlanBZP.Classes.GlobalData.Feiertage = value
    End Set
  End Property

  Public Shared Property FirmenAdresse() As Common.VB.Data.Entities.FirmenAdresse

  Public Shared ReadOnly Property FirmenNr() As Integer
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.FirmenNr
    End Get
  End Property

  Public Shared Property Kolonnen() As List(Of DataObjectKolonne) = New List(Of DataObjectKolonne)

  Public Shared Property Lizenzierung() As ILizenzierung

  Public Shared Property Lohnarten() As ObservableCollection(Of DataObjectLohnart) = New ObservableCollection(Of DataObjectLohnart)

  Private Shared _MandantenAuswahl As Boolean

  Public Shared Property Maschinen() As List(Of DataObjectFahrzeugMaschine) = New List(Of DataObjectFahrzeugMaschine)

  Public Shared Property Mitarbeiter() As List(Of DataObjectMitarbeiter) = New List(Of DataObjectMitarbeiter)

  Public Shared Property MitarbeiterAll() As List(Of DataObjectMitarbeiter) = New List(Of DataObjectMitarbeiter)

  Private Shared _MitarbeiterAktivAndInaktivCheckAustritt As List(Of DataObjectMitarbeiter) = New List(Of DataObjectMitarbeiter)

  Public Shared Property MitarbeiterStatus() As List(Of DataObjectMitarbeiterStatus)

  Public Shared Property OutlookHelper() As Common.VB.Classes.OutlookHelper

  Public Shared Property PrjNrVelveLor() As String

  Public Shared Property PrjRepVelveLor() As Boolean

  Public Shared Property Projekte() As List(Of DataObjectProjekt) = New List(Of DataObjectProjekt)
  Public Shared Property ProjektList() As List(Of DataObjectProjekt) = New List(Of DataObjectProjekt)


  Public Shared Property ProjektListStandard() As List(Of DataObjectProjektStandard) = New List(Of DataObjectProjektStandard)

  Private Shared _RegKeyCode As String = Nothing
  ''' <summary>
  ''' Cached after the first successful lookup. If GetRegKeyCode throws, the field stays Nothing and
  ''' the next read tries again. An empty-string result is cached, because only Nothing triggers
  ''' another lookup.
  ''' </summary>
  Public Shared ReadOnly Property RegKeyCode() As String
    Get
      If IsNothing(_RegKeyCode) Then
        _RegKeyCode = GetRegKeyCode()
      End If
      Return _RegKeyCode
    End Get
  End Property

  Public Shared Property SelectedDate() As Date
  Public Shared ReadOnly Property SplashImage() As String
    Get
      Return "SplashScreen_2025.bmp"
    End Get
  End Property

  Public Shared Property StartDate() As Date

  Public Shared Property Wetterbericht() As Wetterbericht
  Private Shared _WinBZPFilePath As String
  ''' <summary>
  ''' Built once from the ProgramData directory and reused while non-empty. WinControlFilePath works
  ''' the same way.
  ''' </summary>
  Public Shared ReadOnly Property WinBZPFilePath As String
    Get
      If String.IsNullOrEmpty(_WinBZPFilePath) Then
        _WinBZPFilePath = Common.VB.Classes.PathHelper.GetProgramDataDirectory() + "\Codex\Client\WinBZP\WinBZP.exe"
      End If
      Return _WinBZPFilePath
    End Get
  End Property
  Private Shared _WinControlFilePath As String
  Public Shared ReadOnly Property WinControlFilePath As String
    Get
      If String.IsNullOrEmpty(_WinControlFilePath) Then
        _WinControlFilePath = Common.VB.Classes.PathHelper.GetProgramDataDirectory() + "\Codex\Client\WinControl\Geräteverwaltung.exe"
      End If
      Return _WinControlFilePath
    End Get
  End Property

  Private Shared _VelvelorDokuPath As String
  ''' <summary>
  ''' Taken from SQLDokuPath in the Version section of calsavex.ini on the server path. When that is
  ''' empty, it falls back to the server path plus "Dokumente\". Otherwise trailing backslashes are
  ''' trimmed and exactly one is added, so "Doku\\" becomes "Doku\". The value is cached, so
  ''' VelvelorPathServer must be set before the first read.
  ''' </summary>
  Public Shared ReadOnly Property VelvelorDokuPath As String
    Get
      If String.IsNullOrEmpty(_VelvelorDokuPath) Then
        _VelvelorDokuPath = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPathServer + "calsavex.ini")
        If String.IsNullOrEmpty(_VelvelorDokuPath) Then
          _VelvelorDokuPath = VelvelorPathServer + "Dokumente\"
        Else
          _VelvelorDokuPath = _VelvelorDokuPath.TrimEnd("\"c) + "\"
        End If
      End If
      Return _VelvelorDokuPath
    End Get
  End Property


  Private Shared _VelvelorPathClient As String
  Public Shared ReadOnly Property VelvelorPathClient() As String
    Get
      'Velvelor-Pfad auf Client
      If String.IsNullOrEmpty(_VelvelorPathClient) Then
        '#### C-948 ProgramData-Pfad holen
        _VelvelorPathClient = Common.VB.Classes.PathHelper.GetProgramDataDirectory() + "\Codex\Client\Velvelor\"
      End If
      Return _VelvelorPathClient
    End Get

  End Property

  ''' <summary>
  ''' Forwards to GlobalSettings. BenutzeOutlook and VelvelorDokuPath read it only once, on their
  ''' first access.
  ''' </summary>
  Public Shared Property VelvelorPathServer() As String
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer
    End Get
    Set(ByVal value As String)
      CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer = value
    End Set
  End Property

  ''' <summary>
  ''' Maps to AppPathServer in GlobalSettings, not to a field named after WinPlaner.
  ''' </summary>
  Public Shared Property WinPlanerPathServer() As String
    Get
      Return CommonPlanBZP.Classes.GlobalSettings.AppPathServer
    End Get
    Set(ByVal value As String)
      CommonPlanBZP.Classes.GlobalSettings.AppPathServer = value
    End Set
  End Property
  Public Shared Function GetBZPGuidBezeichnung() As String
    ' The label is "Planer [" plus a two-digit year, month and day, a hyphen and the 24-hour time
    ' as HH:mm, then "]".
    Return "Planer [" + DateTime.Now().ToString("yyMMdd-HH:mm") + "]"
  End Function

  ''' <summary>
  ''' Scans every position of every project in Projekte and adds one entry per position whose type
  ''' and number both match. The entry is "R" for a repair project or "P" otherwise, followed by
  ''' PrjNr, so repair project 123 gives "R123". A project with two matching positions appears
  ''' twice. No match gives an empty list.
  ''' </summary>
  Public Shared Function GetProjektBezug(pintPosTyp As Integer, pstrNummer As String) As List(Of String)

    Dim GetProjektBezugTemp As List(Of String) = New List(Of String)
    Try
      For Each f As DataObjectProjekt In Projekte
        For Each p As DataObjectProjektPosition In f.ItemsSource
          If p.Typ = pintPosTyp AndAlso p.Nummer = pstrNummer Then
            GetProjektBezugTemp.Add(If(f.Reparatur, "R", "P") & f.PrjNr)
          End If
        Next
      Next

      Return GetProjektBezugTemp
    Catch ex As Exception
      ' After the error dialog the method returns Nothing, not an empty list, so callers must
      ' handle both.
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
    Return Nothing
  End Function

  Public Shared Function GetRegKeyCode() As String
    ' DataAccess must be assigned before the first read of RegKeyCode.
    If IsNothing(DataAccess) Then Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
    Dim repo As New Common.VB.Data.Repositories.XPASGlobalEinstellungenRepository(DataAccess)
    repo.PropertiesFilter.Add("RegKeyCode")
    Dim mrec As Common.VB.Data.Entities.XPASGlobalEinstellungen
    Dim msg As String = ""
    ' Reads the record with key 0. A non-empty msg becomes an exception with the truncated text. A
    ' missing record yields an empty string.
    mrec = repo.Get(0, msg)
    If Not String.IsNullOrEmpty(msg) Then
      Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(msg))
    End If
    If IsNothing(mrec) Then
      Return String.Empty
    End If
    Return mrec.RegKeyCode
  End Function

  Public Shared Function GetStdProjektBezeichnung(ByVal pintStdPrjIndex As Integer, _
         Optional ByRef pstrKurzbezeichnung As String = "", _
         Optional ByRef pstrLANummer As String = "") As String
    Try
      ' Find returns the first standard project with this index. Its short name and LA number are
      ' passed back through the ByRef parameters, and its Bezeichnung is returned. With no match
      ' all three are empty strings.
      Dim DataObjectProjektStandard As DataObjectProjektStandard = ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = pintStdPrjIndex)
      If Not IsNothing(DataObjectProjektStandard) Then
        pstrKurzbezeichnung = DataObjectProjektStandard.KurzBezeichnung
        pstrLANummer = DataObjectProjektStandard.LA_Nummer
        Return DataObjectProjektStandard.Bezeichnung
      Else
        pstrKurzbezeichnung = String.Empty
        pstrLANummer = String.Empty
        Return String.Empty
      End If
    Catch ex As Exception
      ' On an exception the ByRef parameters may keep whatever they held before, and the return
      ' value is empty.
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return String.Empty
    End Try
  End Function


  Public Enum Vorbelegung
    Aktiv
    Inaktiv
  End Enum

  ''' <summary>
  ''' Planning modes of the absence planner: the index of the standard project that it books (Urlaub).
  ''' </summary>
  Public Enum AppPlanMode
    PLM_URLAUB = Standard_Projekt_Default_Mitarbeiter_Alternative_1
  End Enum

End Class

Public Class CustomTemplateSelector
  Inherits DataTemplateSelector

  Public Property SpecialTemplate() As DataTemplate
    Get
      Return m_SpecialTemplate
    End Get
    Set(value As DataTemplate)
      m_SpecialTemplate = value
    End Set
  End Property
  Private m_SpecialTemplate As DataTemplate

  ''' <summary>
  ''' Only Telerik calendar button contents whose date PlanBZPData.IsFeiertag reports as a holiday
  ''' are considered. Every other item falls back to the base selector.
  ''' </summary>
  Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
    Dim cbc As Telerik.Windows.Controls.Calendar.CalendarButtonContent = TryCast(item, Telerik.Windows.Controls.Calendar.CalendarButtonContent)
    If (cbc IsNot Nothing) Then
      Dim dat As Date = cbc.Date
      Dim str As String = ""
      If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(dat, str) Then
        ' str first receives output from IsFeiertag and is then overwritten with the upper-cased
        ' button type, so the match below ignores case.
        str = DirectCast(item, Telerik.Windows.Controls.Calendar.CalendarButtonContent).ButtonType.ToString().ToUpper()
        ' Only DATE buttons get SpecialTemplate. Week-name buttons and all other button types
        ' reach the base selector.
        Select Case str
          Case "DATE"
            Return SpecialTemplate
          Case "WEEKNAME"

          Case Else

        End Select
      End If
    End If
    Return MyBase.SelectTemplate(item, container)
  End Function

End Class
