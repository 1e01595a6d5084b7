' Drives the synchronisation service between company 1 and the cloud database in two ways: through
' its COM class, and, past the app licence check, by running the synchronizers, repositories and
' mappers directly. The Hosts fixture creates the databases once for all tests. It publishes the
' company connection through an ini file found via the registry and points the cloud client at the
' cloud database, so DataAccessFactory and EvdaVelServiceClient reach these databases with no
' further setup. Tests seed rows and check what arrived in the cloud through Execute and Count.
Imports System.Data.SqlClient
Imports System.IO
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports EvdaVel.ServiceClient
Imports EvdaVel.ServiceClient.Classes
Imports EvdaVel.Shared.Classes
Imports EvdaVel.Synchro.Interop
Imports EvdaVel.Synchro.Mapping
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizers
Imports Microsoft.Win32
Imports Xunit

Namespace EvdaVel

    ''' <summary>
    ''' 104 SynchroService as 060's COM class and 059/117's factory create it, between company 1 (Velvelor001) and the
    ''' cloud database (EvdaVelCloud).
    ''' </summary>
    Public Class SynchroServiceTests
        Implements IClassFixture(Of SynchroServiceTests.Hosts)

        Public Class Hosts
            Inherits [Shared].SqlServerStandIn
            ''' <summary>
            ''' A fresh folder for each fixture instance, so separate runs never share an ini file.
            ''' </summary>
            Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "evdavel-" & Guid.NewGuid().ToString("N"))

            Public Sub New()
                MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "EvdaVelCloud=db/EvdaVelCloud.sql")
                ' the Velvelor folder with calsavex.ini, found through the registry as DataAccessFactory reads it
                Directory.CreateDirectory(Folder)
                ' The ini file holds the server and login in its [Version] section under
                ' SQLServer, SQLUser and SQLPasswort.
                File.WriteAllText(Path.Combine(Folder, "calsavex.ini"), $"[Version]{vbCrLf}SQLServer={DataSource}{vbCrLf}SQLUser={User}{vbCrLf}SQLPasswort={Password}{vbCrLf}")
                ' The folder is registered in the local machine's 32-bit registry view, so the
                ' test process needs write access to that hive.
                RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey("Software\Codex\Pfade").SetValue("Velvelor", Folder)
                ' This is a shared static setting: every EvdaVelServiceClient created afterwards
                ' in this process talks to the cloud database.
                ConnectionSettings.WebServerConnectionString = ConnectionString("EvdaVelCloud")
            End Sub

            Public Sub Execute(pstrDb As String, pstrSql As String, ParamArray pvalues As Object())
                Using con As New SqlConnection(ConnectionString(pstrDb)), cmd As New SqlCommand(pstrSql, con)
                    ' Values bind by position to @p0, @p1 and so on, so the SQL must name its
                    ' parameters in that order.
                    For i = 0 To pvalues.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, pvalues(i)) : Next
                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Sub

            Public Function Count(pstrDb As String, pstrTable As String) As Integer
                ' The table text goes into the query unchanged, so callers can append a WHERE
                ' clause to count a subset, as the upload test does.
                Using con As New SqlConnection(ConnectionString(pstrDb)), cmd As New SqlCommand($"SELECT COUNT(*) FROM {pstrTable}", con)
                    con.Open()
                    Return CInt(cmd.ExecuteScalar())
                End Using
            End Function
        End Class

        Private ReadOnly _Hosts As Hosts

        Public Sub New(pHosts As Hosts)
            _Hosts = pHosts
        End Sub

        ''' <summary>
        ''' The zero date of COM dates: the COM class returns it for a project with no synchro date,
        ''' and the day-planning upload below is given it as both ends of its range.
        ''' </summary>
        Private Shared ReadOnly NullDatum As New Date(1899, 12, 30)

        ''' <summary>
        ''' As the COM host runs it: every call that needs the app licence stops at the check (the customer has no
        ''' transmit record here, so the checker refuses to start); nothing reaches the cloud or the synchro entries.
        ''' </summary>
        <Fact>
        Public Sub ComClass_UploadsActivationAndSynchronisation_StopAtTheAppLicenceCheck()
            Dim com As New SynchroServiceInterop()
            ' The rows of the three upload tables are summed here and compared before and after
            ' the calls, to show that no upload reached the cloud.
            Dim CloudRows = Function() _Hosts.Count("EvdaVelCloud", "ArtikelLeistungen") + _Hosts.Count("EvdaVelCloud", "Sichten") + _Hosts.Count("EvdaVelCloud", "Tagesplanung")
            Dim intCloudRows As Integer = CloudRows()
            Dim lisErr As New List(Of String)
            Dim strErr As String = ""
            ' strErr is reused, and each call's error text is copied into the list right after the
            ' call, so all five results are checked on their own.
            com.ProjektPositionenSynchroAktivieren(1, "1001", strErr) : lisErr.Add(strErr)
            com.ProjektPositionenSynchronisieren(1, "1001", strErr) : lisErr.Add(strErr)
            com.ArtikelLeistungenUploaden(1, "Dach", strErr) : lisErr.Add(strErr)
            com.SichtenUploaden(1, strErr) : lisErr.Add(strErr)
            com.TagesplanungUploaden(1, NullDatum, NullDatum, strErr) : lisErr.Add(strErr)
            Assert.All(lisErr, Sub(e) Assert.StartsWith("Fehler beim Prüfen der App-Registrierung:", e))
            Assert.False(com.GetIstProjektPositionenSynchroAktiv(1, "1001", strErr))
            Assert.Equal(intCloudRows, CloudRows())
            ' a project that was never activated has no synchro date: COM gets the zero date
            Assert.Equal(NullDatum, com.GetProjektSynchroDatum(1, "1001", False, strErr))
            ' The two later calls leave strErr empty, so at least one of them overwrites the
            ' licence error left behind by the uploads.
            Assert.Equal("", strErr)
        End Sub

        ''' <summary>
        ''' Behind the licence check: the synchro entries as activation writes them, the synchronizers that
        ''' synchronisation runs (project, positions, work progress, both ways), then deactivation through the factory.
        ''' </summary>
        <Fact>
        Public Sub BehindTheCheck_ProjectPositionsAndWorkProgress_AreSynchronised_ThenDeactivated()
            ' A project, one of its positions and a progress entry of 40 percent for that
            ' position's key and variant; the synchronizers below read these rows.
            _Hosts.Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff, HName1, HOrt) VALUES (@p0, @p1, @p2, @p3, @p4)", "2001", "K4711", "Halle Nord", "Müller", "Hannover")
            _Hosts.Execute("Velvelor001", "INSERT INTO Projek_Position2 (RecordNr, PrjNr, Variante, Schluessel, PosNr, Bezeichnung, SollMenge, ErstelltAm) VALUES (1, @p0, 1, @p1, @p2, @p3, 12, @p4)", "2001", "01.001", "1.1", "Dachrinne", #2026-12-01#)
            _Hosts.Execute("Velvelor001", "INSERT INTO Projek_Arbeitsfortschritt (PrjNr, Variante, PosSchluessel, Tagesdatum, Reihenfolge, Prozent, ErstelltAm) VALUES (@p0, 1, @p1, @p2, 1, 40, @p2)", "2001", "01.001", #2026-12-02#)
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(1)
            Dim gsr As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim strErr As String = ""
            For Each strBereich In {"Projekt", "ProjektPositionen"}
                ' Activation writes one entry per area; with both entries present, the service
                ' reports both project synchro and positions synchro as active.
                gsr.Insert(New TeltaLiaCloudGlobalSynchro With {.BezugAuf = "Projekt 2001", .Bereich = strBereich, .FirmenNr = 1}, strErr)
                Assert.Equal("", strErr)
            Next
            Dim service = SynchroServiceFactory.Create()
            ' And evaluates both operands, so both queries run even when the first returns False.
            Assert.True(service.GetIstProjektSynchroAktiv(1, "2001", False, strErr) And service.GetIstProjektPositionenSynchroAktiv(1, "2001", strErr))

            Dim csc As New EvdaVelServiceClient()
            ' The project goes first, because positions and progress are looked up by the cloud
            ' project's ID. The first argument is Nothing on this first run and a date on the
            ' later progress run.
            Call New ProjektSynchronizer(Nothing, SynchroPermissions.All, "K100", "2001", da, csc).Synchronize()
            ' Positions may be inserted and updated in both directions but deleted only on the
            ' server side.
            Call New PositionSynchronizer(Nothing, SynchroPermissions.InsertOnClient Or SynchroPermissions.UpdateOnClient Or SynchroPermissions.InsertOnServer Or SynchroPermissions.UpdateOnServer Or SynchroPermissions.DeleteOnServer, "K100", "2001", da, csc).Synchronize()
            ' Progress gets insert and update rights both ways and no delete right at all.
            Dim spmAfs = SynchroPermissions.InsertOnClient Or SynchroPermissions.UpdateOnClient Or SynchroPermissions.InsertOnServer Or SynchroPermissions.UpdateOnServer
            Call New ArbeitsfortschrittSynchronizer(Nothing, spmAfs, "K100", "2001", da, csc).Synchronize()

            Dim wp = csc.ProjekteGetByPrjNr("K100", 1, "2001", False)
            Assert.Equal(("Halle Nord", "Hannover"), (wp.Suchbegriff, wp.Ort))
            Dim pos = csc.ProjektPositionenGetListByProjektID(wp.ID_Projekt).Single()
            Assert.Equal(("01.001", 12.0), (pos.Schluessel, pos.SollMenge))
            Dim afs = csc.ArbeitsfortschritteGetListByProjektID(wp.ID_Projekt).Single()
            ' The progress entry points at the cloud position created just before it, which is why
            ' positions are synchronised ahead of progress.
            Assert.Equal((pos.ID_Position, 40.0), (afs.ID_Position, afs.Prozent))

            ' the app reports progress: the next synchronisation brings it into Velvelor
            afs.Prozent = 75
            ' The change is made on the cloud side with a current edit time; the next run, given a
            ' since-date, brings 75 back into the company's progress table.
            afs.BearbeitetAm = Date.Now
            csc.ArbeitsfortschritteUpdate(afs)
            Call New ArbeitsfortschrittSynchronizer(#2026-12-03#, spmAfs, "K100", "2001", da, csc).Synchronize()
            Assert.Equal(75.0, New ArbeitsfortschrittRepository(da).GetListByPrjNr("2001", strErr).Single().Prozent)

            ' Deactivation goes through the service; Or evaluates both queries, and both must now
            ' return False.
            service.ProjektSynchroDeaktivieren(1, "2001", False, strErr)
            Assert.Equal("", strErr)
            Assert.False(service.GetIstProjektSynchroAktiv(1, "2001", False, strErr) Or service.GetIstProjektPositionenSynchroAktiv(1, "2001", strErr))
        End Sub

        ''' <summary>
        ''' The uploads behind the licence check, step by step as SynchroService runs them once the check has passed:
        ''' articles/services of a group, the views and the day planning (only plans of a project known to the cloud and
        ''' with an employee or a vehicle go up).
        ''' </summary>
        <Fact>
        Public Sub BehindTheCheck_ArticlesViewsAndDayPlanning_AreUploaded()
            ' Two entries of group Dach (article A-100 and service L-7) and one of group Bad; only
            ' the two Dach rows are expected in the cloud.
            _Hosts.Execute("Velvelor", "INSERT INTO XEVDAVELGlobal_ArtikelLeistungen (FirmenNr, PosArt, Nr, Bezeichnung, Gruppe, Mengeneinheit) VALUES (1, 'A', 'A-100', 'Zinkblech', 'Dach', 'm2'), (1, 'L', 'L-7', 'Rinne montieren', 'Dach', 'm'), (1, 'A', 'A-200', 'Fliese', 'Bad', 'St')")
            _Hosts.Execute("Velvelor", "INSERT INTO XVELVELORGlobal_Sichten (FirmenNr, Firmenname, Projek, SArtik) VALUES (1, 'Dachbau GmbH', 1, 1)")
            _Hosts.Execute("Velvelor001", "INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung) VALUES (3, 'H-DB 100')")
            ' Three plans: g1 for project 3001 with vehicle 3, g2 for the same project with
            ' FM_Index 0, and g3 for project 9999, which the cloud never receives.
            _Hosts.Execute("Velvelor001", "INSERT INTO Plan_Projektdaten ([GUID], PrjNr, Datum, FM_Index, Nummer, Reparatur, VM) VALUES ('g1', '3001', @p0, 3, '', 0, 1), ('g2', '3001', @p0, 0, '', 0, 1), ('g3', '9999', @p0, 3, '', 0, 1)", #2026-12-07#)
            Dim csc As New EvdaVelServiceClient()
            ' Only project 3001 exists in the cloud, so a cloud project ID can be found only for
            ' plans of that project.
            csc.ProjekteInsert(New Global.EvdaVel.Shared.Models.WebProjekt With {.KundeNr = "K100", .FirmenNr = 1, .PrjNr = "3001"})
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(1)
            Dim strErr As String = ""

            ' The repository is queried once for articles (A) and once for services (L) of the
            ' group, and the two lists are joined.
            Dim lisAle = New XEvdaVelArtikelLeistungRepository(da).GetListByFirmenNrPosArtGruppe(1, "A", "Dach", strErr)
            lisAle.AddRange(New XEvdaVelArtikelLeistungRepository(da).GetListByFirmenNrPosArtGruppe(1, "L", "Dach", strErr))
            csc.ArtikelLeistungInsertList(Mapper(New MappingProfile_XEvdaVelArtikelLeistung_WebArtikelLeistung("K100")).Map(Of List(Of Global.EvdaVel.Shared.Models.WebArtikelLeistung))(lisAle))

            Dim xws = New XVelvelorGlobalSichtRepository(da).GetByFirmenNr(1, strErr)
            csc.SichtenInsert(Mapper(New MappingProfile_XVelvelorGlobalSicht_WebSicht("K100")).Map(Of Global.EvdaVel.Shared.Models.WebSicht)(xws))

            Dim lisPlan = New PlanProjektdatenRepository(da).GetListByMinMaxDatum(#2026-12-01#, #2026-12-31#, strErr)
            Dim lisWp = {csc.ProjekteGetByPrjNr("K100", 1, "3001", False)}.ToList()
            Dim lisFm = New PlanFahrzeugeMaschinenRepository(da).GetList(strErr)
            ' The profile gets the cloud projects, an empty employee list and the vehicles as
            ' lookup data, so with no employees a plan can qualify only through its vehicle name.
            Dim lisTp = Mapper(New MappingProfile_PlanProjektdaten_WebTagesplanung(lisWp, New List(Of Global.EvdaVel.Shared.Models.WebMitarbeiter), lisFm)).Map(Of List(Of Global.EvdaVel.Shared.Models.WebTagesplanung))(lisPlan)
            ' Worked through: g1 has a project ID and the vehicle name of FM_Index 3, so it goes
            ' up. g2 gets no vehicle name and g3 no project ID, so both are left out, which leaves
            ' the single Tagesplanung row counted below.
            csc.TagesplanungInsertList(lisTp.Where(Function(wtp) wtp.ID_Projekt > 0 And (wtp.ID_Mitarbeiter > 0 Or Not String.IsNullOrEmpty(wtp.KFZ_Bezeichnung))).ToList())
            Assert.Equal("", strErr)

            Assert.Equal(2, _Hosts.Count("EvdaVelCloud", "ArtikelLeistungen WHERE KundeNr = 'K100' AND Gruppe = 'Dach'"))
            Assert.Equal(("Dachbau GmbH", 1), (csc.SichtenGetList("K100").Single().Firmenname, csc.SichtenGetList("K100").Single().Projek))
            Assert.Equal(1, _Hosts.Count("EvdaVelCloud", "Tagesplanung WHERE KFZ_Bezeichnung = 'H-DB 100' AND PrjNr = '3001'"))
            Assert.Equal(1, _Hosts.Count("EvdaVelCloud", "Tagesplanung"))
        End Sub

        ''' <summary>
        ''' Each profile is built with its own lookup data, so every call creates its own
        ''' configuration and mapper.
        ''' </summary>
        Private Shared Function Mapper(pProfile As AutoMapper.Profile) As AutoMapper.IMapper
            Return New AutoMapper.MapperConfiguration(Sub(cfg) cfg.AddProfile(pProfile)).CreateMapper()
        End Function
    End Class
End Namespace
