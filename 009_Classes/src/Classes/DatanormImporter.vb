' Runs a whole Datanorm import for one file. It detects the version from the first line, gets a
' matching line parser, reads the CSV lines, parses and processes them, and returns the database
' writer's log.
Imports Interfaces

Namespace Classes

Public Class DatanormImporter
    Implements IDatanormImporter

    Public Function ImportDatanormDatei(pstrPfadDatei As String) As List(Of String) Implements IDatanormImporter.ImportDatanormDatei

        Dim strVersion As String = DatanormVersionErmitteln.GetDatanormVersion(pstrPfadDatei)
        Dim tmpDatanormParserFac As New DatanormCsvZeilenParserFactory
        Dim tmpDatanormParser As DatanormCsvZeilenParserBase = tmpDatanormParserFac.CreateParser(strVersion)
        Dim lisCsvZeilen = CsvDateiReader.CsvZeilenEinlesen(pstrPfadDatei)

        Return DatanormDbWriter.DatanormObjekteInDbSchreiben(DatanormZeilenProcessor.DatanormZeilenVerarbeiten(tmpDatanormParser.CsvZeilenParsen(lisCsvZeilen)))

    End Function

End Class

End Namespace
