' Runs IEvdaVelServiceClient against the EvdaVelCloud database of the CloudDb fixture. The
' fixture's constructor points ConnectionSettings.WebServerConnectionString at that database, and
' the client that each test instance creates then works on it. The first test writes, reads and
' deletes a chain of registration, project, position, progress entry and time value. The second
' shows an update limited to named columns, and the third the rules of the registration key check.
' Each test uses its own KundeNr, so rows left in the shared database stay out of the other tests'
' queries.
Imports EvdaVel.ServiceClient
Imports EvdaVel.ServiceClient.Classes
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Shared.Models
Imports Xunit

''' <summary>057: the cloud tables (db/EvdaVelCloud.sql on the SQL Server stand-in) through IEvdaVelServiceClient.</summary>
Public Class EvdaVelServiceClientTests
    Implements IClassFixture(Of EvdaVelServiceClientTests.CloudDb)

    Public Class CloudDb
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("EvdaVelCloud=db/EvdaVelCloud.sql")
            ' This is a shared setting, set once when xUnit creates the fixture and before any
            ' test method calls the client.
            ConnectionSettings.WebServerConnectionString = ConnectionString("EvdaVelCloud")
        End Sub
    End Class

    Private ReadOnly _Client As IEvdaVelServiceClient = New EvdaVelServiceClient()

    ''' <summary>
    ''' The parameter is unused, but it makes xUnit create CloudDb, and so set the connection
    ''' string, before this class is built.
    ''' </summary>
    Public Sub New(pDb As CloudDb)
    End Sub

    <Fact>
    Public Sub RegistrationsProjectsPositionsAndTimeValues_AreWrittenReadAndDeleted()
        _Client.RegistrierungInsert(New WebRegistrierung With {.GeräteID = "DEV-1", .KundeNr = "K100", .Aktiv = True, .AppCode = "T", .RegKeyCode = "ABC123"})
        ' The update, for the same device, adds DeviceName "Tablet", which the single K100
        ' registration must then show.
        _Client.RegistrierungUpdate(New WebRegistrierung With {.GeräteID = "DEV-1", .KundeNr = "K100", .Aktiv = True, .AppCode = "T", .DeviceName = "Tablet"})
        Assert.Equal("Tablet", _Client.RegistrierungGetList("K100").Single().DeviceName)

        _Client.ProjekteInsert(New WebProjekt With {.KundeNr = "K100", .FirmenNr = 1, .PrjNr = "1001", .Name1 = "Neubau Halle"})
        ' The ID found by customer, company and project number links the position, progress entry
        ' and time value below to this project.
        Dim id As Integer = _Client.ProjekteGetProjektIDByPrjNr("K100", 1, "1001", False)
        Assert.Equal("Neubau Halle", _Client.ProjekteGetByProjektID(id).Name1)
        _Client.ProjektPositionenInsert(New WebPosition With {.ID_Projekt = id, .PrjNr = "1001", .Schluessel = "01.001", .SollMenge = 12.5})
        Dim pos = _Client.ProjektPositionenGetListByProjektID(id).Single()
        _Client.ArbeitsfortschritteInsert(New WebArbeitsfortschritt With {.ID_Position = pos.ID_Position, .PrjNr = "1001", .PosSchluessel = "01.001", .Prozent = 40, .Tagesdatum = #2026-12-01#})
        Assert.Equal(40.0, _Client.ArbeitsfortschritteGetListByProjektID(id).Single().Prozent)
        _Client.ZeitwerteInsert(New WebZeitwert With {.ID_Projekt = id, .KundenNr = "K100", .FirmenNr = 1, .PrjNr = "1001", .MitarbeiterNr = "7", .Beginn = #2026-12-01 07:00#, .Ende = #2026-12-01 15:30#})
        ' The time value runs from 07:00 to 15:30 and is the only one counted for the project.
        Assert.Equal(1, _Client.ZeitwerteGetCountByProjektID(id))
        Dim zw = _Client.ZeitwerteGetListByFirmenNrReparaturPrjNr("K100", 1, False, "1001").Single()
        Assert.Equal(#2026-12-01 15:30#, zw.Ende.Value)

        ' Rows are deleted from the time values up to the registration, the reverse of the
        ' inserts. The asserts after the deletes check that each level is gone, with the project
        ' reading back as Nothing.
        _Client.ZeitwerteDeleteByZeitwertIDs(New List(Of Integer) From {zw.ID_Zeitwert})
        _Client.ProjektPositionenDeleteByProjektID(id)
        _Client.ProjekteDelete(id)
        _Client.RegistrierungDelete("DEV-1")
        Assert.Equal(0, _Client.ZeitwerteGetCountByProjektID(id))
        Assert.Equal(0, _Client.ProjektPositionenGetCountByProjektID(id))
        Assert.Null(_Client.ProjekteGetByProjektID(id))
        Assert.Empty(_Client.RegistrierungGetList("K100"))
    End Sub

    <Fact>
    Public Sub UpdateWithPropertiesFilter_WritesOnlyTheNamedColumns()
        _Client.ProjekteInsert(New WebProjekt With {.KundeNr = "K200", .FirmenNr = 1, .PrjNr = "2001", .Name1 = "alt", .Ort = "Hannover"})
        Dim prj = _Client.ProjekteGetByPrjNr("K200", 1, "2001", False)
        prj.Name1 = "neu"
        prj.Ort = "Celle"
        ' Only "Name1" is named, so Name1 becomes "neu" while Ort keeps "Hannover", even though
        ' the object held "Celle".
        _Client.ProjekteUpdate(prj, New List(Of String) From {"Name1"})
        prj = _Client.ProjekteGetByPrjNr("K200", 1, "2001", False)
        Assert.Equal(("neu", "Hannover"), (prj.Name1, prj.Ort))
        ' With True as the last argument, the same lookup returns 0 for this project.
        Assert.Equal(0, _Client.ProjekteGetProjektIDByPrjNr("K200", 1, "2001", True))
    End Sub

    <Fact>
    Public Sub CheckRegKeyCode_NeedsAnActiveRegistrationOfTheKeyAndOfOneOfTheAppCodes()
        _Client.RegistrierungInsert(New WebRegistrierung With {.GeräteID = "DEV-3", .KundeNr = "K300", .Aktiv = True, .AppCode = "T", .RegKeyCode = "KEY300"})
        _Client.RegistrierungInsert(New WebRegistrierung With {.GeräteID = "DEV-4", .KundeNr = "K300", .Aktiv = False, .AppCode = "D", .RegKeyCode = "KEY300"})
        ' DEV-3 is active with app code T, and DEV-4 is inactive with app code D, both using
        ' KEY300. The check passes without app codes and with T and D, which DEV-3 satisfies. It
        ' fails with D alone, because DEV-4 is inactive, and it fails for an unknown key.
        Assert.True(_Client.RegistrierungCheckRegKeyCode("KEY300", "K300"))
        Assert.True(_Client.RegistrierungCheckRegKeyCode("KEY300", "K300", New List(Of String) From {"T", "D"}))
        Assert.False(_Client.RegistrierungCheckRegKeyCode("KEY300", "K300", New List(Of String) From {"D"}))
        Assert.False(_Client.RegistrierungCheckRegKeyCode("OTHER", "K300"))
        ' With False as the argument, the list holds only DEV-4, the inactive registration.
        Assert.Equal("DEV-4", _Client.RegistrierungGetListByAktivAppCodes("K300", False).Single().GeräteID)
    End Sub
End Class
