' Tests the program's ProjektPositionRepository on Projek_Position2 rows seeded into company 1 of
' the FirmenDb fixture. Each test gets a new DataAccess from DA, lets Seed empty the table and
' insert its own rows, then reads them back by project, or by project and variant. The second test
' shows that variant 0 also matches positions whose Variante is NULL, while other variants match
' only their own rows.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Xunit

''' <summary>
''' 054 KalkWerteKopieren: the project positions that the window loads (Loaded: own project and variant;
''' btnSuche: the searched project), read by the program's repository from the SQL Server stand-in.
''' </summary>
Public Class KalkWerteKopierenTests
    Implements IClassFixture(Of KalkWerteKopierenTests.FirmenDb)

    ''' <summary>The SQL Server stand-in with company 1 (Velvelor001) made from db/VelvelorFirma.sql.</summary>
    Public Class FirmenDb
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    Private ReadOnly _Sql As FirmenDb

    Public Sub New(pSql As FirmenDb)
        _Sql = pSql
    End Sub

    Private Function DA() As DataAccess
        Return New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = _Sql.DataSource, .User = [Shared].SqlServerStandIn.User, .Password = [Shared].SqlServerStandIn.Password, .FirmenNr = 1}
    End Function

    ''' <summary>Empties Projek_Position2 and inserts the positions: PrjNr, Variante (Nothing = NULL), LfdNr, Nr, PosArt, Lohnminuten, MaterialKosten, FremdKosten.</summary>
    Private Shared Sub Seed(pDA As DataAccess, ParamArray prows As Object()())
        ' The table name comes from GetTableName rather than being written out. The DELETE empties
        ' the table, so each test sees only the rows it passes in.
        Dim strTable As String = pDA.GetTableName("Projek", "Position2")
        pDA.DBNonQuery("Projek", "DELETE FROM " & strTable, Nothing)
        For Each row In prows
            Dim par As New Dictionary(Of String, Object)
            For i As Integer = 0 To row.Length - 1
                ' If keeps a present value and turns Nothing into DBNull.Value, which the insert
                ' stores as NULL. The parameters are named p0 upward after their index in the row.
                par.Add("p" & i, If(row(i), DBNull.Value))
            Next
            ' Bezeichnung reuses @p3, so each position's description equals its Nr, for example
            ' "1.2".
            pDA.DBNonQuery("Projek", "INSERT INTO " & strTable & " (PrjNr, Variante, LfdNr, Nr, PosArt, Lohnminuten, MaterialKosten, FremdKosten, Bezeichnung) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p3)", par)
        Next
    End Sub

    <Fact>
    Public Sub Window_LoadsTheOwnVariantAndTheSearchedProject_WithTheirCalculationValues()
        Dim da1 As DataAccess = DA()
        ' Project 1001 gets two positions in variant 1, stored with LfdNr 2 before LfdNr 1, and
        ' one in variant 2. Project 2002 gets one position in variant 0.
        Seed(da1, {"1001", 1, 2, "1.2", "L", 30.0, 12.5, 0.0},
                  {"1001", 1, 1, "1.1", "L", 0.0, 0.0, 0.0},
                  {"1001", 2, 3, "1.3", "L", 5.0, 5.0, 5.0},
                  {"2002", 0, 1, "9.1", "M", 45.0, 80.25, 19.9})
        Dim repo As New ProjektPositionRepository(da1)
        Dim strError As String = ""

        ' The result is sorted by LfdNr here, so the check does not depend on the order the
        ' repository returns. Variant 2's position 1.3 must be left out.
        Dim eigene As List(Of ProjektPosition) = repo.GetListByPrjNrVariante("1001", 1, strError).OrderBy(Function(p) p.LfdNr).ToList
        Assert.Equal("", strError)
        Assert.Equal({"1.1", "1.2"}, eigene.Select(Function(p) p.Nr))
        ' eigene(1) is LfdNr 2, the row seeded with 30 minutes of labour and 12.5 material cost.
        Assert.Equal(30.0, eigene(1).Lohnminuten)
        Assert.Equal(12.5, eigene(1).MaterialKosten)

        ' GetListByPrjNr takes no variant, and 2002 has a single position, so Assert.Single
        ' returns it.
        Dim fremde As List(Of ProjektPosition) = repo.GetListByPrjNr("2002", strError)
        Assert.Equal("", strError)
        Dim quelle As ProjektPosition = Assert.Single(fremde)
        Assert.Equal(("2002", 1, "M"), (quelle.PrjNr, quelle.LfdNr, quelle.PosArt))
        Assert.Equal((45.0, 80.25, 19.9), (quelle.Lohnminuten, quelle.MaterialKosten, quelle.FremdKosten))
    End Sub

    <Fact>
    Public Sub MainVariant_AlsoTakesPositionsWithoutVariant_OtherVariantsOnlyTheirOwn()
        Dim da1 As DataAccess = DA()
        Seed(da1, {"1001", Nothing, 1, "1.1", "L", 0.0, 0.0, 0.0},
                  {"1001", 0, 2, "1.2", "L", 0.0, 0.0, 0.0},
                  {"1001", 1, 3, "1.3", "L", 0.0, 0.0, 0.0})
        Dim repo As New ProjektPositionRepository(da1)
        Dim strError As String = ""

        ' For variant 0 the query returns LfdNr 1 (Variante NULL) and LfdNr 2 (Variante 0), but
        ' not 3. For variant 1 it returns only LfdNr 3.
        Assert.Equal({1, 2}, repo.GetListByPrjNrVariante("1001", 0, strError).Select(Function(p) p.LfdNr).OrderBy(Function(i) i))
        Assert.Equal({3}, repo.GetListByPrjNrVariante("1001", 1, strError).Select(Function(p) p.LfdNr))
        Assert.Equal("", strError)
    End Sub

End Class
