' Loads all rows of the Stammdaten table in the SMitarb database into a list of Mitarbeiter
' objects, using the DataAccess instance given at construction. GetList builds a select statement
' from the shared DBName and TableName, runs it and maps each row's columns through DA's
' conversion helpers. Failures are reported through a ByRef message instead of being thrown.
Imports Common.VB.Classes
Imports Common.VB.SearchHelper
Imports System.ComponentModel.Composition

Namespace SuchMasken.Classes

Public Class MitarbeiterRepository
  'Repository Klasse für Daten-Operationen mit Mitarbeiter

  Public ReadOnly Property DA As DataAccess
  Public Shared ReadOnly Property DBName As String
    Get
      Return "SMitarb"
    End Get
  End Property

  Public Shared ReadOnly Property TableName As String
    Get
      Return "Stammdaten"
    End Get
  End Property

  ''' <summary>
  ''' Every query uses the DataAccess stored here.
  ''' </summary>
  Public Sub New(pDA As DataAccess)
    _DA = pDA
  End Sub

  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Mitarbeiter)

    ' Cleared first, so an empty message after the call means success.
    prefstrErrMsg = ""

    Try

      Dim l_sql As String = ""
      l_sql = "select Nummer, Name1, Name2, Name3, Name4, NKZ, NotizenAdresse, Ort, PLZ1, Postfach, RecordNr, Straße, Telefon1, Telefon2, Mobil1, Mobil2, DatumEintritt, DatumAustritt"
      ' The table name is resolved by DA from the database and table names, not used literally.
      l_sql &= " from " & DA.GetTableName(DBName, TableName)

      Dim dataset As DataSet
      dataset = DA.DBSelectDS(DBName, l_sql, Nothing)

      Dim liste As New List(Of Mitarbeiter)
      ' Only the first table of the result is read, and a query with no rows gives an empty list.
      For Each row As DataRow In dataset.Tables(0).Rows
        liste.Add(New Mitarbeiter With
                  {.Nummer = DA.CStr(row("Nummer")),
                  .Name1 = DA.CStr(row("Name1")),
                  .Name2 = DA.CStr(row("Name2")),
                  .Name3 = DA.CStr(row("Name3")),
                  .Name4 = DA.CStr(row("Name4")),
                  .NKZ = DA.CStr(row("NKZ")),
                  .NotizenAdresse = DA.CStr(row("NotizenAdresse")),
                  .Ort = DA.CStr(row("Ort")),
                  .PLZ1 = DA.CStr(row("PLZ1")),
                  .Postfach = DA.CStr(row("Postfach")),
                  .RecordNr = DA.CInt(row("RecordNr")),
                  .Straße = DA.CStr(row("Straße")),
                  .Telefon1 = DA.CStr(row("Telefon1")),
                  .Telefon2 = DA.CStr(row("Telefon2")),
                  .Mobil1 = DA.CStr(row("Mobil1")),
                  .Mobil2 = DA.CStr(row("Mobil2")),
                  .DatumEintritt = DA.CDate(row("DatumEintritt")),
                  .DatumAustritt = DA.CDate(row("DatumAustritt"))
                  })

      Next

      Return liste

    Catch ex As Exception
      ' Any exception is turned into a message for the caller. The caller then also gets an empty
      ' list, so an empty list alone can't tell a failure from a table with no rows.
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return New List(Of Mitarbeiter)
    End Try
  End Function


End Class

End Namespace
