' Reads project data from the "Projek" database through a DataAccess object passed to the
' constructor, which supplies table names, runs queries and converts column values. GetList joins
' the project master table with three related tables on the project number and turns each result
' row into a Projekt. GetRecordNrListByPosBezSearchTerm splits a search string into words and
' returns the distinct record numbers of projects that have a position whose description contains
' every word. Each method first clears the error message; if an exception occurs, it fills the
' message from ErrorHelper and returns an empty list. A caller must therefore check the message to
' tell a failure from an empty result.
Imports System.ComponentModel.Composition
Imports Common.VB.Classes

Namespace SuchMasken.Classes
Public Class ProjektRepository

    ''' <summary>
    ''' Set only in the constructor and never reassigned, so every query of an instance goes to the
    ''' same connection.
    ''' </summary>
    Private _DA As DataAccess

    ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Logical database key passed both to GetTableName and to DBSelectDS, so table names and the
    ''' query resolve against the same database.
    ''' </summary>
    Shared ReadOnly Property DBName() As String
        Get
            Return "Projek"
        End Get
    End Property

    Shared ReadOnly Property TableName() As String
        Get
            Return "Vormaske"
        End Get
    End Property

    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Projekt)

        prefstrErrMsg = ""

        Try
            ' Resolved names are spliced straight into the command text, so they must already be
            ' in the form the current database type accepts.
            Dim tablePrj As String = Me.DA.GetTableName(DBName, TableName)
            Dim tableHst As String = Me.DA.GetTableName(DBName, "Vormaske2")
            Dim tableErg As String = Me.DA.GetTableName(DBName, "Projektergebnis")
            Dim tableAufg As String = Me.DA.GetTableName(DBName, "Aufgaben")

            ' Only RecordNr and PrjNr are qualified with the alias p, so every other column name
            ' must occur in just one of the four joined tables, or the select becomes ambiguous.
            Dim strCmd As String = "select p.RecordNr, p.PrjNr, AktVariante, PrjSuchbegriff, PrjBezeichnung, PrjEDatum, PrjEName, PrjBDatum, PrjBName, Status, HNr, HName1, HName2, HPLZ, HOrt, BAdresse, ArchAdresse, AngebotAdresse, RechnungsAdresse, Bestellzeichen, RechnungsNr, GutschriftNr, HTelefon, HMobil"
            strCmd &= ", HMobil2, HEMail"
            strCmd &= ", Soll_KostenGesamt, Ist_KostenGesamt, Soll_GewinnGesamt, Ist_GewinnGesamt, Soll_Ausloese, Ist_Ausloese, PauschPreis"
            strCmd &= ", Notizen"
            strCmd &= " from "

            ' JET needs chained joins nested in parentheses, so for JET the result is "((p left
            ' join p2 …) left join erg …) left join aufg …", while other database types get the
            ' flat form.
            If Me.DA.DBType = DataAccess.EnumDBType.JET Then
                strCmd &= "(("
            End If

            strCmd &= tablePrj & " as p left join " & tableHst & " as p2 on p.PrjNr = p2.PrjNr2"

            If Me.DA.DBType = DataAccess.EnumDBType.JET Then
                strCmd &= ")"
            End If

            ' Left joins keep every project even without matching rows, but a table with several
            ' rows for one PrjNr repeats that project once per row.
            strCmd &= " left join " & tableErg & " as erg on p.PrjNr = erg.PrjNr"
            If Me.DA.DBType = DataAccess.EnumDBType.JET Then
                strCmd &= ")"
            End If

            strCmd &= " left join " & tableAufg & " as aufg on p.PrjNr = aufg.PrjNr"

            ' The command has no parameters, so Nothing is passed; the rows arrive in the first
            ' table of the DataSet.
            Dim ds As System.Data.DataSet = Me.DA.DBSelectDS(DBName, strCmd, Nothing)

            Dim liste As New List(Of Projekt)

            For Each myDataRow As System.Data.DataRow In ds.Tables(0).Rows

                liste.Add(New Projekt() With {
                        .RecordNr = DataAccess.CInt(myDataRow("RecordNr")),
                        .PrjNr = DataAccess.CStr(myDataRow("PrjNr")),
                        .AktVariante = DataAccess.CInt(myDataRow("AktVariante")),
                        .PrjSuchbegriff = DataAccess.CStr(myDataRow("PrjSuchbegriff")),
                        .PrjBezeichnung = DataAccess.CStr(myDataRow("PrjBezeichnung")),
                        .PrjEDatum = DataAccess.CDate(myDataRow("PrjEDatum")),
                        .PrjEName = DataAccess.CStr(myDataRow("PrjEName")),
                        .PrjBDatum = DataAccess.CDate(myDataRow("PrjBDatum")),
                        .PrjBName = DataAccess.CStr(myDataRow("PrjBName")),
                        .Status = DataAccess.CStr(myDataRow("Status")),
                        .HNr = DataAccess.CStr(myDataRow("HNr")),
                        .HName1 = DataAccess.CStr(myDataRow("HName1")),
                        .HName2 = DataAccess.CStr(myDataRow("HName2")),
                        .HPLZ = DataAccess.CStr(myDataRow("HPLZ")),
                        .HOrt = DataAccess.CStr(myDataRow("HOrt")),
                        .BAdresse = DataAccess.CStr(myDataRow("BAdresse")),
                        .ArchAdresse = DataAccess.CStr(myDataRow("ArchAdresse")),
                        .AngebotAdresse = DataAccess.CStr(myDataRow("AngebotAdresse")),
                        .RechnungsAdresse = DataAccess.CStr(myDataRow("RechnungsAdresse")),
                        .Bestellzeichen = DataAccess.CStr(myDataRow("Bestellzeichen")),
                        .RechnungsNr = DataAccess.CStr(myDataRow("RechnungsNr")),
                        .GutschriftNr = DataAccess.CStr(myDataRow("GutschriftNr")),
                        .HTelefon = DataAccess.CStr(myDataRow("HTelefon")),
                        .HMobil = DataAccess.CStr(myDataRow("HMobil")),
                        .HMobil2 = DataAccess.CStr(myDataRow("HMobil2")),
                        .HEMail = DataAccess.CStr(myDataRow("HEMail")),
                        .Soll_KostenGesamt = DataAccess.CDbl(myDataRow("Soll_KostenGesamt")),
                        .Ist_KostenGesamt = DataAccess.CDbl(myDataRow("Ist_KostenGesamt")),
                        .Soll_GewinnGesamt = DataAccess.CDbl(myDataRow("Soll_GewinnGesamt")),
                        .Ist_GewinnGesamt = DataAccess.CDbl(myDataRow("Ist_GewinnGesamt")),
                        .Soll_Ausloese = DataAccess.CDbl(myDataRow("Soll_Ausloese")),
                        .Ist_Ausloese = DataAccess.CDbl(myDataRow("Ist_Ausloese")),
                        .PauschPreis = DataAccess.CDbl(myDataRow("PauschPreis")),
                        .Notizen = DataAccess.CStr(myDataRow("Notizen"))
                    })
            Next

            Return liste
        Catch ex As Exception
            ' The partly built list is dropped, so callers never receive a partial result.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Projekt)
        End Try

    End Function

    ''' <summary>
    ''' Example: "  Rohr  Bogen" splits on single spaces into "", "", "Rohr", "", "Bogen"; trimming
    ''' and dropping the empties leaves "Rohr" and "Bogen". Nothing is treated like "".
    ''' </summary>
    Public Function GetRecordNrListByPosBezSearchTerm(ByVal pstrPosBezSearchTerm As String, ByRef prefstrErrMsg As String) As List(Of Integer)

        prefstrErrMsg = ""

        Try

            ' zerlegen des Search-Strings in einzelne Search-Terms, getrennt durch Leerzeichen
            Dim lstSearchTerms As List(Of String) = (If(pstrPosBezSearchTerm, "")).Split(" ").ToList()

            ' alles Leerzeichen vorne und hinten abschneiden und die leeren Strings sowie NULL Strings entfernen
            lstSearchTerms = lstSearchTerms.Select(Function(strSearchTerm) strSearchTerm.Trim()).ToList()
            lstSearchTerms = lstSearchTerms.Where(Function(strSearchTerm) (Not String.IsNullOrEmpty(strSearchTerm))).ToList()

            ' Hier wird der SQL-Command aufgebaut, der nur die RecNrs der Projekte liefert, die in den entsprechenden Positionen den SearchTerm enthalten
            Dim strCmd As String = "select distinct prj.RecordNr As PrjRecNr from " & Me.DA.GetTableName("Projek", "Position2") & " as pos"
            ' The inner join keeps only projects that have at least one position, and distinct
            ' collapses several matching positions into one record number.
            strCmd &= " inner join " & Me.DA.GetTableName("Projek", "Vormaske") & " as prj on pos.PrjNr = prj.PrjNr"

            ' With no terms there is no where clause, so the method returns every project that has
            ' any position. Single quotes are doubled, so O'Neil becomes like '%O''Neil%'. Terms
            ' are joined with "and" on the same row, so one position must contain them all.
            If lstSearchTerms.Count > 0 Then
                ' wenn mind. 1 Search-Term angegeben wurde, dann einen where-Clause anhängen - wenn ein Projekt in mind. einer Position den SearchTerm enthält, 
                ' dann bleibt das Projek nach dem where - sonst fliegt es raus
                strCmd &= " where " & String.Join(" and ", lstSearchTerms.Select(Function(strSearchTerm) ("pos.Bezeichnung like '%" & strSearchTerm.Replace("'", "''") & "%'")))
            End If

            ' DBName equals the "Projek" literal used for the table names above, so both point at
            ' the same database.
            Dim ds As System.Data.DataSet = Me.DA.DBSelectDS(DBName, strCmd, Nothing)

            Dim liste As New List(Of Integer)

            For Each myDataRow As System.Data.DataRow In ds.Tables(0).Rows

                liste.Add(DataAccess.CInt(myDataRow("PrjRecNr")))
            Next

            Return liste
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Integer)
        End Try

    End Function

End Class
End Namespace
