' Holds application-wide state as shared properties of a single class. Some properties forward to
' GlobalSettings or GlobalData, so both places always see the same value. Others are plain shared
' values that callers assign. Rubriken, Arbeitsauftraege and ArbeitsauftraegeTermine load from
' BZPData.ProjektData on first read and keep that list until it is set to Nothing. Loading
' Arbeitsauftraege also fetches documents and reloads Rubriken to link each work order to its
' section. The lookup functions read ProjektAuswahl and Mitarbeiter, which callers must assign
' beforehand, and report exceptions through ShowErr.
Imports Common.VB.Data
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Helper
Imports Common.VB.Interfaces
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Dokumentenmanagement
Imports LIC_Check_Interfaces
Imports System.Data.SqlClient
Imports System.Windows.Media
Imports System.Windows
Imports SqlClientExpansion

Public Class AppSettings

    ''' <summary>
    ''' Keeps no value of its own; reads and writes go straight to GlobalSettings.AppName.
    ''' </summary>
    Public Shared Property AppName As String
        Get
            Return GlobalSettings.AppName
        End Get
        Set(value As String)
            GlobalSettings.AppName = value
        End Set
    End Property

    Private Shared _Rubriken As List(Of ViewModels.RubrikViewModel)

    ''' <summary>
    ''' Loaded from the database on the first read and then cached; assigning Nothing makes the next
    ''' read load it again.
    ''' </summary>
    Public Shared Property Rubriken As List(Of ViewModels.RubrikViewModel)
        Get
            If IsNothing(_Rubriken) Then
                ' Wraps each loaded section record in a RubrikViewModel, so the cached list holds
                ' view models rather than the raw records.
                _Rubriken = BZPData.ProjektData.GetDataArbAufRubriken().Select(Function(r) New ViewModels.RubrikViewModel(r)).ToList()
            End If

            Return _Rubriken
        End Get
        Set(value As List(Of ViewModels.RubrikViewModel))
            _Rubriken = value
        End Set
    End Property

    Public Shared ReadOnly Property SplashImage As String
        Get
            Return "SplashScreen_2025.bmp"
        End Get
    End Property

    Private Shared _Arbeitsauftraege As List(Of ViewModels.ArbeitsauftragViewModel)

    Public Shared Property Arbeitsauftraege As List(Of ViewModels.ArbeitsauftragViewModel)
        Get
            ' Runs only while the cache is empty; assigning Nothing to the property forces a full
            ' reload, including documents and sections.
            If IsNothing(_Arbeitsauftraege) Then
                Dim olistArbeitsauftraege As List(Of Arbeitsauftrag) = BZPData.ProjektData.GetDataArbeitsauftraege()
                _Arbeitsauftraege = olistArbeitsauftraege.Select(Function(a) New ViewModels.ArbeitsauftragViewModel(a)).ToList()

                'Dokumente in einem Rutsch holen, um die Performance zu verbessern.
                Dim DokumentGuids = olistArbeitsauftraege.Select(Function(a) a.DokumentGUID).Distinct().ToList

                Dim Dokumente = BZPData.ProjektData.GetDataDmsDokumenteByDokumentGUIDs(DokumentGuids)

                _Arbeitsauftraege.ForEach(Sub(a)
                                              ' An order whose GUID has no matching document gets
                                              ' Nothing as its Dokument.
                                              a.Dokument = Dokumente.FirstOrDefault(Function(d) d.DokumentGUID = a.DokumentGUID)
                                          End Sub)

                'Rubriken zurücksetzen, um sie neu mit Arbeitsaufträgen zu initialisieren.
                _Rubriken = Nothing

                'Rubriken hinzufügen.
                _Arbeitsauftraege.ForEach(Sub(a)
                                              ' Reading Rubriken here reloads it from the database
                                              ' because _Rubriken was just cleared. Orders without
                                              ' a matching section get Nothing.
                                              a.Rubrik = Rubriken.FirstOrDefault(Function(r) r.ArbAufRubrikGUID = a.ArbAufRubrikGUID)
                                          End Sub)

            End If

            Return _Arbeitsauftraege
        End Get
        Set(value As List(Of ViewModels.ArbeitsauftragViewModel))
            _Arbeitsauftraege = value
        End Set
    End Property

    Public Shared ReadOnly Property ArbeitsstundenProTag As Double
        Get
            ' Throws instead of returning a default when the company data has not been assigned
            ' yet.
            If IsNothing(FirmenSonstiges) Then
                Throw New InvalidOperationException("Die sonstigen Firmendaten wurden noch nicht initialisiert.")
            End If

            ' A StdTag of 0 counts as unset and falls back to 8 hours; e.g. StdTag 7.5 returns
            ' 7.5, StdTag 0 returns 8.
            Return If(FirmenSonstiges.StdTag = 0, 8, FirmenSonstiges.StdTag)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionString_SQLClient As String
        Get
            Return GlobalSettings.ConnectionString_SQLClient
        End Get
    End Property

    Public Shared Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement

    Public Shared ReadOnly Property FirmenNr As Integer
        Get
            Return GlobalSettings.FirmenNr
        End Get
    End Property

    Public Shared Property StichtagRückwirkend As Date

    Public Shared Property EinstellungenFirma As XBZPEinstellungen

    Public Shared Property EinstellungenGlobal As XBZPGlobalEinstellungen

    Public Shared Property DataAccess As DataAccess
        Get
            Return GlobalSettings.DataAccess
        End Get
        Set(value As DataAccess)
            GlobalSettings.DataAccess = value
        End Set
    End Property

    Private Shared _VelvelorPathClient As String

    Public Shared ReadOnly Property VelvelorPathClient As String
        Get
            ' The path is built once from the program-data directory and cached. An empty string
            ' is treated like Nothing and triggers a rebuild.
            If String.IsNullOrEmpty(_VelvelorPathClient) Then
                _VelvelorPathClient = PathHelper.GetProgramDataDirectory() & "\Codex\Client\Velvelor\"
            End If

            Return _VelvelorPathClient
        End Get
    End Property

    Public Shared Property VelvelorPathServer As String
        Get
            Return GlobalSettings.VelvelorPathServer
        End Get
        Set(value As String)
            GlobalSettings.VelvelorPathServer = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so besides True and False it can hold Nothing.
    ''' </summary>
    Public Shared Property WinGALLENEXLizenziert As Boolean?

    Public Shared Property WinBZPPathServer As String
        Get
            Return GlobalSettings.AppPathServer
        End Get
        Set(value As String)
            GlobalSettings.AppPathServer = value
        End Set
    End Property

    Private Shared _WinPlanerFilePath As String

    Public Shared ReadOnly Property WinPlanerFilePath As String
        Get
            If String.IsNullOrEmpty(_WinPlanerFilePath) Then
                ' Built and cached like VelvelorPathClient, but points to the executable file
                ' itself rather than a folder.
                _WinPlanerFilePath = PathHelper.GetProgramDataDirectory & "\Codex\Client\WinPlaner\WinPlaner.exe"
            End If

            Return _WinPlanerFilePath
        End Get
    End Property

    Public Shared Property FirmenAdresse As FirmenAdresse

    Public Shared Property FirmenSonstiges As FirmenSonstiges

    Public Shared Property curDefault As Input.Cursor

    Public Shared Property ProjektÜbersichtBauphasen As List(Of Bauphase)

    Private Shared _ArbeitsauftraegeTermine As List(Of ArbAufTermin)

    Public Shared Property ArbeitsauftraegeTermine As List(Of ArbAufTermin)
        Get
            ' Loaded on first read and cached; assigning Nothing forces a reload on the next read.
            If IsNothing(_ArbeitsauftraegeTermine) Then
                _ArbeitsauftraegeTermine = BZPData.ProjektData.GetDataArbAufTermine()
            End If

            Return _ArbeitsauftraegeTermine
        End Get
        Set(value As List(Of ArbAufTermin))
            _ArbeitsauftraegeTermine = value
        End Set
    End Property

    Public Shared Property DokuManSrv As DokuManService

    ''' <summary>
    ''' Forwards to GlobalData.Feiertage, so a holiday list assigned here is the one GlobalData
    ''' sees.
    ''' </summary>
    Public Shared Property Feiertage As List(Of DataObjectFeiertag)
        Get
            Return GlobalData.Feiertage
        End Get
        Set(value As List(Of DataObjectFeiertag))
            GlobalData.Feiertage = value
        End Set
    End Property

    Public Shared Property Lizenzierung As ILizenzierung

    Public Shared Property Lohnarten As List(Of Global.DataObjects.Lohnart)

    Public Shared Property PrjChanged As Boolean

    Public Shared Property Infoboard As Boolean

    Public Shared Property PrjNrAutoStart As String

    Public Shared Property BauleiterPersNr As String

    Public Shared Property Projektart As String

    Public Shared Property ParaSQLServer As String

    Public Shared Property ParaSQLUser As String

    Public Shared Property ParaSQLPasswort As String

    Public Shared Property AnzahlMitarbeiterAutoStart As Integer

    Public Shared Property Mitarbeiter As List(Of Global.DataObjects.Mitarbeiter)

    Public Shared Property MitarbeiterStatus As List(Of DataObjectMitarbeiterStatus)

    Public Shared Property Kolonnen As List(Of Global.DataObjects.Kolonne)

    Public Shared Property KolonnenMitarbeiter As List(Of Global.DataObjects.KolonneMitarbeiter)

    Public Shared Property MitarbeiterZuordnungWinPlaner As DataSet
    Public Shared Property FahrzeugeMaschinenZuordnungWinPlaner As DataSet

    Public Shared Property Fahrzeuge As List(Of Global.DataObjects.FahrzeugMaschine)

    Public Shared Property Maschinen As List(Of Global.DataObjects.FahrzeugMaschine)

    Public Shared Property ProjektArten As List(Of Global.DataObjects.ProjektArt)

    Public Shared Property ProjektAuswahl As List(Of Global.DataObjects.ProjektAuswahl)
    ''' <summary>
    ''' Returns Name1 of the first employee whose Nummer equals the given number, or an empty string
    ''' if none matches. If Mitarbeiter is Nothing, no Return is reached and the result is Nothing.
    ''' </summary>
    Public Shared Function GetBauleiterFromPersNr(pstrPersNr As String) As String
        Try
            If Not (IsNothing(Mitarbeiter)) Then
                Dim oMitarbeiter = Mitarbeiter.Find(Function(fc) fc.Nummer = pstrPersNr)
                If IsNothing(oMitarbeiter) Then Return String.Empty
                Return oMitarbeiter.Name1
            End If
        Catch ex As Exception
            Call ShowErr(ex, "")
        End Try
    End Function
    ''' <summary>
    ''' Finds the first ProjektAuswahl entry with the given project number and the same repair flag.
    ''' Returns the site manager's Name1 and writes his number to pstrPersNr. If nothing is found,
    ''' the result is an empty string and pstrPersNr stays unchanged.
    ''' </summary>
    Public Shared Function GetBauleiterFromProjektAuswahl(pstrPrjNr As String, pbolReparatur As Boolean, Optional ByRef pstrPersNr As String = Nothing) As String
        Dim bauleiter As String = ""
        Try

            For Each Eintrag In ProjektAuswahl
                If Eintrag.PrjNr = pstrPrjNr Then
                    ' And binds tighter than Or, so this is true only when both flags are equal;
                    ' e.g. pbolReparatur True and Eintrag.Reparatur False skips the entry.
                    If pbolReparatur And Eintrag.Reparatur Or Not pbolReparatur And Not Eintrag.Reparatur Then
                        If Not String.IsNullOrEmpty(Eintrag.BauleiterPersNr) Then
                            For Each ma In Mitarbeiter
                                If ma.Nummer = Eintrag.BauleiterPersNr Then
                                    pstrPersNr = ma.Nummer
                                    GetBauleiterFromProjektAuswahl = ma.Name1
                                    Exit Function
                                End If
                            Next
                        End If
                        ' Only the first matching entry is examined. If its site manager number is
                        ' empty or not in Mitarbeiter, the search ends with an empty result.
                        Exit For
                    End If
                End If
            Next
            GetBauleiterFromProjektAuswahl = bauleiter
        Catch ex As Exception
            Call ShowErr(ex, "")
        End Try
    End Function
    ''' <summary>
    ''' Uses the same match rule as GetBauleiterFromProjektAuswahl and returns the Suchbegriff of
    ''' the first matching entry, or an empty string if none matches.
    ''' </summary>
    Public Shared Function GetSuchbegriffFromProjektAuswahl(pstrPrjNr As String, pbolReparatur As Boolean) As String
        Try

            For Each Eintrag In ProjektAuswahl
                If Eintrag.PrjNr = pstrPrjNr Then
                    If pbolReparatur And Eintrag.Reparatur Or Not pbolReparatur And Not Eintrag.Reparatur Then
                        Return Eintrag.Suchbegriff
                    End If
                End If
            Next
            Return ""
        Catch ex As Exception
            Call ShowErr(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Builds a new list each call holding only entries that are both flagged Reparatur and
    ''' Aktiviert, in their ProjektAuswahl order.
    ''' </summary>
    Public Shared Function GetReparaturProjekteFromProjektAuswahl() As List(Of Global.DataObjects.ProjektAuswahl)
        Try
            Dim olstRep As New List(Of Global.DataObjects.ProjektAuswahl)

            For Each Eintrag In ProjektAuswahl
                If Eintrag.Reparatur Then
                    If Eintrag.Aktiviert Then
                        olstRep.Add(Eintrag)
                    End If
                End If
            Next
            Return olstRep
        Catch ex As Exception
            Call ShowErr(ex, "")
        End Try
    End Function

    Public Shared Property Farben As List(Of Global.DataObjects.Farbe)

    ''' <summary>
    ''' Set by callers as a shared brush.
    ''' </summary>
    Public Shared Property ColorReparatur As Brush

    Public Shared Property ColorGeräte As Brush

    Public Shared Property ColorBauphaseAbgeschlossen As Media.Brush

    Public Shared Property ColorBauphaseProjektkalender As Media.Brush

    ''' <summary>
    ''' A list of brushes held like the single colours above; the shown code does not fill it.
    ''' </summary>
    Public Shared Property ColorsAuslastung As List(Of Brush)

    Public Shared Property DropEventFromDataGrid As Boolean

    Public Shared Property DropEventFromDataGridProjekt As Boolean

    Public Shared Property WeatherService As WeatherForecast.WeatherForecastService

    Public Shared Property WetterDataContext As WetterInfos
End Class
