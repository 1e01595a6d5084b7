' Runs the data-correction program's entry point in-process against a shared set of SQL Server
' databases and checks the rows it leaves behind. Each test first seeds the tables it later reads
' through Seed, which deletes every row before inserting, so tests sharing the class fixture do
' not see each other's data. Run calls the entry point with the arguments that Args builds and
' captures the console output. Rows reads a query back as sorted, pipe-joined strings, so the
' assertions do not depend on row order.
Imports System.Data
Imports System.IO
Imports Common.VB.Classes
Imports Xunit

''' <summary>092 "Daten-Korrektur": Program.Main against the SQL Server stand-in.</summary>
Public Class DatenKorrekturTests
    Implements IClassFixture(Of DatenKorrekturTests.Databases)

    ''' <summary>The global database and three company databases, made from the scripts in db/.</summary>
    Public Class Databases
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            ' Each entry maps a database name to the script that creates it; the three company
            ' databases come from the same script, so they start with identical tables.
            MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql", "Velvelor003=db/VelvelorFirma.sql")
        End Sub
    End Class

    Private ReadOnly _Sql As Databases

    Public Sub New(pSql As Databases)
        _Sql = pSql
    End Sub

    Private Function DA(pintFirmenNr As Integer) As DataAccess
        ' FirmenNr selects the company database; DA(0) is used below to seed the Firma table of
        ' the global database Velvelor.
        Return New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = _Sql.DataSource, .User = Databases.User, .Password = Databases.Password, .FirmenNr = pintFirmenNr}
    End Function

    ''' <summary>Empties the table and inserts the rows; Nothing becomes NULL.</summary>
    Private Shared Sub Seed(pDA As DataAccess, pstrDB As String, pstrTable As String, pstrColumns As String, ParamArray prows As Object()())
        Dim strTable As String = pDA.GetTableName(pstrDB, pstrTable)
        pDA.DBNonQuery(pstrDB, $"DELETE FROM {strTable}", Nothing)
        ' Column names are split on commas without trimming, so the list must hold no spaces, and
        ' each row needs at least as many values as there are columns.
        Dim arrColumns As String() = pstrColumns.Split(","c)
        For Each row In prows
            Dim par As New Dictionary(Of String, Object)
            For i As Integer = 0 To arrColumns.Length - 1
                par.Add("p" & i, row(i))
            Next
            ' Values go in as parameters @p0, @p1 and so on, in column order; only the table name
            ' and the column names are written into the SQL text.
            pDA.DBNonQuery(pstrDB, $"INSERT INTO {strTable} ({pstrColumns}) VALUES ({String.Join(", ", par.Keys.Select(Function(k) "@" & k))})", par)
        Next
    End Sub

    Private Shared Function Rows(pDA As DataAccess, pstrDB As String, pstrSql As String) As List(Of String)
        ' DataAccess.CStr turns each value into text, and a NULL key reads back as an empty field,
        ' as in "P2|" below.
        Return pDA.DBSelectDS(pstrDB, pstrSql, Nothing).Tables(0).Rows.Cast(Of DataRow)().
            Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) DataAccess.CStr(v)))).OrderBy(Function(s) s).ToList()
    End Function

    Private Function Run(ParamArray pargs As String()) As (Code As Integer, Output As String)
        Dim swOut As New StringWriter()
        Dim twOld As TextWriter = Console.Out
        Console.SetOut(swOut)
        Try
            ' The argument array is wrapped in an Object array so the entry point receives it as
            ' its single String() parameter; the Integer it returns is the exit code.
            Dim intCode As Integer = CInt(GetType(DatenKorrektur).Assembly.EntryPoint.Invoke(Nothing, New Object() {pargs}))
            Return (intCode, swOut.ToString())
        Finally
            ' The console redirect applies to the whole process, so it is undone even when the
            ' program throws.
            Console.SetOut(twOld)
        End Try
    End Function

    Private Function Args(ParamArray pextra As String()) As String()
        Return {"DbProvider=Sql", "DbServerName=" & _Sql.DataSource, "DbUserName=" & Databases.User, "DbPassword=" & Databases.Password}.Concat(pextra).ToArray()
    End Function

    <Fact>
    Public Sub OneCompany_DuplicatesLeaveOneRowEach_VeluxCatalogueDataGoes()
        Dim da1 As DataAccess = DA(1)
        ' Duplicates collapse to one row each, NULL keys included: the three P1|1 rows become one,
        ' P1|2 stays, and the two P2 rows with a NULL number become the single "P2|" checked
        ' below.
        Seed(da1, "Projek", "Nachtrag", "PrjNr,NachtragNr", {"P1", 1}, {"P1", 1}, {"P1", 1}, {"P1", 2}, {"P2", Nothing}, {"P2", Nothing})
        Seed(da1, "Projek", "Druckparameter2", "PrjNr,VariantenNr", {"P1", 0}, {"P1", 0}, {"P1", 1})
        Seed(da1, "Projek", "Aufgaben", "PrjNr", {"P1"}, {"P1"}, {"P2"})
        Seed(da1, "PLeist", "Materialauflistung", "RecordNr,LeistNr,ArtikelNr,Menge,Hilfsmittel",
             {1, "L1", "A1", 2.5, False}, {2, "L1", "A1", 2.5, False}, {3, "L1", "A2", 2.5, False})
        ' The assertions fix which catalogue rows go: V100 from Katalog2023 is removed, while A300
        ' with the same creator, V200 from Katalog2024 and V400 from Benutzer stay; the supplier
        ' row of V100 goes with it, and in SLeist VL1 goes while VL2 stays.
        Seed(da1, "SArtik", "Stammdaten", "ArtikelNr,AngelegtWer", {"V100", "Katalog2023"}, {"V200", "Katalog2024"}, {"A300", "Katalog2023"}, {"V400", "Benutzer"})
        Seed(da1, "SArtik", "Lieferantendaten", "ArtikelNr", {"V100"}, {"V200"}, {"A300"})
        Seed(da1, "SLeist", "Stammdaten", "LeistNr,AngelegtWer", {"VL1", "Katalog"}, {"VL2", "Katalog2024"})
        Seed(da1, "SLeist", "Materialauflistung", "LeistNr", {"VL1"}, {"VL2"})

        Dim res = Run(Args("FirmenNr=1"))

        Assert.True(res.Code = 0, res.Output)
        Assert.Contains("Daten korrigiert", res.Output)
        Assert.Equal({"P1|1", "P1|2", "P2|"}, Rows(da1, "Projek", "SELECT PrjNr, NachtragNr FROM Projek_Nachtrag"))
        Assert.Equal({"P1|0", "P1|1"}, Rows(da1, "Projek", "SELECT PrjNr, VariantenNr FROM Projek_Druckparameter2"))
        Assert.Equal({"P1", "P2"}, Rows(da1, "Projek", "SELECT PrjNr FROM Projek_Aufgaben"))
        ' The RecordNr column is dropped as well, once rows 1 and 2, which differ only in it, have
        ' been merged.
        Assert.False(da1.GetTableFieldExists("PLeist", "Materialauflistung", "RecordNr"))
        Assert.Equal({"L1|A1", "L1|A2"}, Rows(da1, "PLeist", "SELECT LeistNr, ArtikelNr FROM PLeist_Materialauflistung"))
        Assert.Equal({"A300", "V200", "V400"}, Rows(da1, "SArtik", "SELECT ArtikelNr FROM SArtik_Stammdaten"))
        Assert.Equal({"A300", "V200"}, Rows(da1, "SArtik", "SELECT ArtikelNr FROM SArtik_Lieferantendaten"))
        Assert.Equal({"VL2"}, Rows(da1, "SLeist", "SELECT LeistNr FROM SLeist_Stammdaten"))
        Assert.Equal({"VL2"}, Rows(da1, "SLeist", "SELECT LeistNr FROM SLeist_Materialauflistung"))
    End Sub

    <Fact>
    Public Sub WithoutFirmenNr_EveryCompanyOfTheFirmaTableIsCorrected()
        ' Only companies 2 and 3 are listed in Firma; each then gets a duplicated project row that
        ' a run without FirmenNr must reduce to one.
        Seed(DA(0), "Velvelor", "Firma", "RecordNr", {2}, {3})
        For Each n In {2, 3}
            Seed(DA(n), "Projek", "Aufgaben", "PrjNr", {"P" & n}, {"P" & n})
        Next

        Dim res = Run(Args())

        Assert.True(res.Code = 0, res.Output)
        For Each n In {2, 3}
            Assert.Equal({"P" & n}, Rows(DA(n), "Projek", "SELECT PrjNr FROM Projek_Aufgaben"))
        Next
    End Sub

    <Fact>
    Public Sub WrongPassword_PrintsFehler_AndReturnsMinusOne()
        ' These are the same arguments as Args with FirmenNr=1, apart from the password, so only
        ' the login can fail.
        Dim res = Run({"DbProvider=Sql", "DbServerName=" & _Sql.DataSource, "DbUserName=" & Databases.User, "DbPassword=falsch", "FirmenNr=1"})

        Assert.Equal(-1, res.Code)
        Assert.Contains("Fehler:", res.Output)
        Assert.DoesNotContain("Daten korrigiert", res.Output)
    End Sub

End Class
