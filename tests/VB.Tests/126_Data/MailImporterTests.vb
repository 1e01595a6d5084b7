' Tests the mail import's watched-folder lookup and the early failures of its Start against a
' database that a class fixture builds, plus a temporary mail store folder. Each test instance
' points the store environment variable at a fresh folder under the temp path and sets the static
' installed flag to True. It also deletes both the shared and the per-user watched-folder rows of
' this machine user, so every test starts with no watched folder. Repository is built anew on each
' access from the one connection and tenant 1. Dispose deletes the store folder.
Imports System.IO
Imports Calvario.WinMail.Contract
Imports Common.VB.Classes
Imports Microsoft.Extensions.Logging.Abstractions
Imports VB.Tests.Shared
Imports Xunit

Namespace Part126

  Public Class VelvelorFirma
    Inherits SqlServerStandIn

    Public Sub New()
      MyBase.New("Velvelor001=db/VelvelorFirma.sql")
    End Sub
  End Class

  ''' <summary>
  ''' The mail import of the WinMail host (126 MailImporter with its repositories) on the SQL Server and Outlook
  ''' stand-ins, as the host creates it: up to the DMS, which these tests don't reach.
  ''' </summary>
  <Collection("Outlook stand-in")>
  Public Class MailImporterTests
    Implements IClassFixture(Of VelvelorFirma), IDisposable

    Private ReadOnly _Sql As VelvelorFirma
    ''' <summary>
    ''' A unique folder per test instance, so tests never share one store or see each other's
    ''' leftovers.
    ''' </summary>
    Private ReadOnly _Store As String = Path.Combine(Path.GetTempPath(), "olstore-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Con As DbConnection
    Private ReadOnly _ComputerUser As String = Environment.MachineName & "\" & Environment.UserName

    Public Sub New(sql As VelvelorFirma)
      _Sql = sql
      _Con = New DbConnection With {.ServerName = sql.DataSource, .UserName = SqlServerStandIn.User, .Password = SqlServerStandIn.Password}
      Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _Store)
      OutlookHelper.IsOutlookInstalled = True
      ' Only Projekte exists under Postfach, so the Fehlt folder of the second test is reported
      ' missing while Projekte is found.
      Directory.CreateDirectory(Path.Combine(_Store, "Postfach", "Projekte"))
      ' The flag picks the row kind, as the lookups below show: True for this user's own rows,
      ' False for the shared ones.
      Repository.DeleteByComputerUser(_ComputerUser, True, "")
      Repository.DeleteByComputerUser(_ComputerUser, False, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Directory.Delete(_Store, True)
    End Sub

    Private ReadOnly Property Repository As Data.MailOrdnerRepository
      Get
        Return New Data.MailOrdnerRepository(_Con, New Multitenancy.TenantService(1))
      End Get
    End Property

    Private Sub InsertWatchedFolder(pstrOrdnerName As String, pstrComputerUser As String)
      Dim lstrErr As String = ""
      Repository.Insert(New Data.MailOrdner With {.OrdnerName = pstrOrdnerName, .ComputerUser = pstrComputerUser, .UeberwachungsOrdner = True, .GeaendertWann = Now}, lstrErr)
      Assert.Equal("", lstrErr)
    End Sub

    <Fact>
    Public Sub WatchedFolder_SharedOrPerUser()
      ' An empty computer user marks the shared folder; the second row belongs to this user only.
      InsertWatchedFolder("\\Postfach\Gemeinsam", "")
      InsertWatchedFolder("\\Postfach\Meiner", _ComputerUser)
      Dim lstrErr As String = ""

      Assert.Equal("\\Postfach\Gemeinsam", Repository.GetUeberwachungsOrdner(_ComputerUser, False, lstrErr).OrdnerName)
      Assert.Equal("\\Postfach\Meiner", Repository.GetUeberwachungsOrdner(_ComputerUser, True, lstrErr).OrdnerName)
      Assert.Equal("", lstrErr)
      ' Another user asking for its own folder gets Nothing, not the shared one.
      Assert.Null(Repository.GetUeberwachungsOrdner("ANDERER\user", True, lstrErr))
    End Sub

    <Fact>
    Public Sub Start_StopsBeforeTheDmsWhenAFolderIsMissing()
      Dim importer As New MailImporter(_Con, NullLogger.Instance, Nothing)

      ' With no watched-folder row at all, Start returns ImportFolderNotFound with the "none
      ' defined" message.
      Dim result = importer.Start(1, "10001", "P4711", True)
      Assert.Equal(EnumErrorCode.ImportFolderNotFound, result.ErrorCode)
      Assert.Equal("Es wurde kein Überwachungsordner definiert.", result.Message)

      InsertWatchedFolder("\\Postfach\Fehlt", _ComputerUser)
      Assert.Equal("Überwachungsordner \\Postfach\Fehlt nicht gefunden.", importer.Start(1, "10001", "P4711", True).Message)

      Repository.DeleteByComputerUser(_ComputerUser, True, "")
      InsertWatchedFolder("\\Postfach\Projekte", _ComputerUser)
      ' The watched folder exists now, but R815 has no watch; the message reads the R prefix as a
      ' repair project and drops it, giving 815.
      result = importer.Start(1, "10001", "R815", True)
      Assert.Equal(EnumErrorCode.ProjectFolderNotFound, result.ErrorCode)
      Assert.Equal("Keine Überwachung zu Reparatur-Projekt 815 festgelegt.", result.Message)

      ' A static flag; the constructor sets it back to True for the next test.
      OutlookHelper.IsOutlookInstalled = False
      Assert.Equal(EnumErrorCode.OutlookNotInstalled, importer.Start(1, "10001", "P4711", True).ErrorCode)
    End Sub

  End Class

End Namespace
