' Runs a DbUp upgrade against one SQL Server database and then aligns which of its tables are
' replicated. PerformDbUpdate builds a SQL-login connection string and takes scripts either from a
' folder, as a run that keeps no journal, or from an assembly chosen through
' CodexDbType.FromDbName. It then runs the engine on a worker thread. Only in assembly mode does
' it create a missing database first and, when ReplikationEingerichtet returns True, add and
' remove tables afterwards. The engine, the adapter and the direct calls all log to the one
' IUpgradeLog passed to the constructor.
Imports DbUp
Imports DbUp.Helpers
Imports System.Reflection
Imports Microsoft.Extensions.Logging

Namespace Classes

  Public Class DbUpdater

    Private ReadOnly _logger As DbUp.Engine.Output.IUpgradeLog

    Public Sub New(logger As DbUp.Engine.Output.IUpgradeLog)

      ' ------------------------------------------------------------------------------------------------
      ' Create a new DbUpdater
      ' ------------------------------------------------------------------------------------------------

      _logger = logger

    End Sub

    ''' <summary>
    ''' Returns result.Successful. It returns False without running anything when no scripts path is
    ''' given and the database name maps to no script set. An empty pstrDatabase leaves Database out
    ''' of the connection string and sets no Db variable.
    ''' </summary>
    Public Async Function PerformDbUpdate(pstrServer As String, pstrUser As String, pstrPassword As String, pstrDatabase As String,
                                          Optional pstrScriptsPath As String = "") As Task(Of Boolean)

      ' ------------------------------------------------------------------------------------------------
      ' Perform the database update
      ' ------------------------------------------------------------------------------------------------
      Dim upgradeBuilder As DbUp.Builder.UpgradeEngineBuilder
      Dim upgrader As DbUp.Engine.UpgradeEngine
      Dim result As DbUp.Engine.DatabaseUpgradeResult
      Dim strConnectionString As String
      Dim thisVariables As Dictionary(Of String, String)
      Dim dbType As String
      Dim scriptAssembly As Assembly

      ' ------------------------------------------------------------------------------------------------
      '   Basis Verbindung erstellen zu master-DB
      ' ------------------------------------------------------------------------------------------------
      ' Encrypt=false: as with System.Data.SqlClient, which these scripts were written for (DbUp's Microsoft.Data.SqlClient
      ' otherwise demands a server certificate that the machine trusts).
      strConnectionString = "Server=""" & pstrServer & """;Integrated Security=false;Encrypt=false;" &
                            "password=""" & pstrPassword & """;user=""" & pstrUser & """"
      ' Each value is wrapped in double quotes so that a semicolon inside server, user or password
      ' does not end the keyword.
      If Not String.IsNullOrEmpty(pstrDatabase) Then
        strConnectionString &= ";Database=""" & pstrDatabase & """"
      End If

      '--- Datenbank erstellen falls Sie noch nicht existiert --------------------------------------
      If String.IsNullOrEmpty(pstrScriptsPath) Then
        ' Only assembly mode creates the database when it is missing; a scripts-folder run never
        ' creates it.
        DbUp.EnsureDatabase.For.SqlDatabase(strConnectionString)
      End If

      '--- UpdateEngine erstellen mit Datenbank-Verbindung ----------------------------------------
      upgradeBuilder = DbUp.DeployChanges.To.SqlDatabase(strConnectionString).LogTo(_logger).LogScriptOutput().WithExecutionTimeout(TimeSpan.FromHours(1))

      thisVariables = New Dictionary(Of String, String)
      If Not String.IsNullOrEmpty(pstrDatabase) Then
        ' DbUp replaces $Db$ in script text with this value, so scripts can refer to the target
        ' database without naming it.
        thisVariables("Db") = pstrDatabase
      End If

      If thisVariables.Count > 0 Then
        ' Add variables for dynamic script replacement
        upgradeBuilder = upgradeBuilder.WithVariables(thisVariables)
      End If

      ' ------------------------------------------------------------------------------------------------
      '   Import-Dateien für UpdateEngine ermitteln
      ' ------------------------------------------------------------------------------------------------
      If Not String.IsNullOrEmpty(pstrScriptsPath) Then
        upgradeBuilder = upgradeBuilder.WithScriptsFromFileSystem(pstrScriptsPath)
      Else

        dbType = Classes.CodexDbType.FromDbName(pstrDatabase)
        If String.IsNullOrEmpty(dbType) Then
          _logger.LogError($"Unbekannte Datenbank: {pstrDatabase}")
          Return False
        End If

        ' The assembly is found by name, e.g. CodexDbUpdate.VelvelorFirma. If it cannot be loaded,
        ' this throws instead of returning False.
        scriptAssembly = Assembly.Load($"CodexDbUpdate.{dbType}")
        upgradeBuilder = upgradeBuilder.WithScriptsEmbeddedInAssembly(scriptAssembly)

      End If

      ' With NullJournal nothing is read from or written to the SchemaVersions journal, so every
      ' script in the folder runs again on each call.
      If Not String.IsNullOrEmpty(pstrScriptsPath) Then

        '--- Durchführen eines Update-Durchlauf, um Datenbank-Journaling zu verhindern bei einem Upgrade-Durchlauf für Development
        upgradeBuilder = upgradeBuilder.JournalTo(New NullJournal())

      End If

      ' ------------------------------------------------------------------------------------------------
      '   Update-Scrip starten
      ' ------------------------------------------------------------------------------------------------
      upgrader = upgradeBuilder.Build()
      ' PerformUpgrade is synchronous; Task.Run keeps the awaiting caller's thread free while the
      ' scripts run. WithExecutionTimeout allows each command up to one hour.
      result = Await Task.Run(Function() upgrader.PerformUpgrade())
      ' ------------------------------------------------------------------------------------------------
      '   Überprüfen auf Replikations-Vorgaben und Anpassungen
      ' ------------------------------------------------------------------------------------------------
      If String.IsNullOrEmpty(pstrScriptsPath) Then

        ' LogLevel.None makes the adapter pass every message on. This step runs whether or not the
        ' upgrade succeeded.
        Dim replicationLogger As New DbUpLoggerAdapter(_logger, Microsoft.Extensions.Logging.LogLevel.None)
        Dim repl As New Classes.Replikation(replicationLogger)
        If repl.ReplikationEingerichtet(pstrServer, pstrUser, pstrPassword, pstrDatabase) Then

          _logger.LogInformation("Replikation erkannt")

          Dim allTbls As List(Of String) = repl.GetAlleTabellenInDB(pstrServer, pstrUser, pstrPassword, pstrDatabase)

          '--- Tabellen, die nicht repliziert werden dürfen ----------------------------------------
          Dim trackingTbls As List(Of String) = allTbls.Where(Function(t) Not IsNothing(t) AndAlso t.EndsWith("_tracking")).ToList
          Dim scopeTbls As List(Of String) = allTbls.Where(Function(t) Not IsNothing(t) AndAlso t.Contains("scope_info")).ToList
          Dim schemaTbls As List(Of String) = allTbls.Where(Function(t) Not IsNothing(t) AndAlso t.Contains("SchemaVersions")).ToList
          ' Example: all tables {Orders, Orders_tracking, scope_info, SchemaVersions} and
          ' replicated {Orders_tracking, Items} give the exclusions {Orders_tracking, scope_info,
          ' SchemaVersions}. Removal is then {Orders_tracking} and addition {Orders}. Items, which
          ' is replicated but not in the table list, is left alone. Matching is case-sensitive,
          ' and Union drops duplicates.
          Dim excludeTbls As List(Of String) = trackingTbls.Union(scopeTbls).Union(schemaTbls).ToList

          Dim rTabellen As List(Of String) = repl.GetTabellenRepliziert(pstrServer, pstrUser, pstrPassword, pstrDatabase)

          '--- Replikation entfernen von Tabellen, die nicht repliziert werden dürfen --------------
          Dim removeTbls As List(Of String) = excludeTbls.Intersect(rTabellen).ToList

          For Each aTbl As String In removeTbls
            _logger.LogInformation($"Entferne Tabelle {aTbl} aus der Replikation")
            repl.TabelleAusReplikationEntfernen(pstrServer, pstrUser, pstrPassword, pstrDatabase, aTbl)
          Next

          '--- Replikation hinzufügen von Tabellen, die noch nicht repliziert werden ---------------
          Dim addTbls As List(Of String) = allTbls.Except(excludeTbls).Except(rTabellen).ToList

          If addTbls.Count > 0 Then
            For Each aTbl As String In addTbls

              _logger.LogInformation($"Füge Tabelle {aTbl} zur Replikation hinzu")
              repl.TabelleInReplikationEinfuegen(pstrServer, pstrUser, pstrPassword, pstrDatabase, aTbl)

            Next

          End If

        End If
      End If

      ' An exception from any replication call propagates out instead of turning into False.
      Return result.Successful

    End Function

  End Class

End Namespace
