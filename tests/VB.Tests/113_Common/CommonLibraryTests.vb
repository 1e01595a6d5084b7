' Checks the shared library's DataAccess against a single company database, along with its ini
' file and text file helpers. The fixture creates Velvelor001 once for the whole class. DA builds
' a DataAccess for company 1 with the given password, so one helper serves both the working login
' and the refused one. The file tests each use a fresh temporary path.
Imports System.IO
Imports Xunit

Namespace CommonLibrary

    Public Class VelvelorFirmaDb
        Inherits [Shared].SqlServerStandIn

        Public Sub New()
            ' Only company 1's database is created, which matches FirmenNr = 1 in DA.
            MyBase.New("Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    ''' <summary>
    ''' The library "Common" (113 with 004): company data through Common.Classes.DataAccess against the SQL Server
    ''' stand-in (Velvelor&lt;FirmenNr&gt;, tables &lt;DB&gt;_&lt;Table&gt;, parameters), a refused login, the ini file helper, and appending lines to a text file.
    ''' </summary>
    Public Class CommonLibraryTests
        Implements IClassFixture(Of VelvelorFirmaDb)

        Private ReadOnly _Sql As VelvelorFirmaDb

        Public Sub New(sql As VelvelorFirmaDb)
            _Sql = sql
        End Sub

        Private Function DA(pstrPasswort As String) As Global.Common.Classes.DataAccess
            Return New Global.Common.Classes.DataAccess With {.Server = _Sql.DataSource, .User = [Shared].SqlServerStandIn.User, .Password = pstrPasswort,
                                                             .FirmenNr = 1, .DBType = Global.Common.Classes.DataAccess.EnumDBType.SQL}
        End Function

        <Fact>
        Public Sub DataAccess_FirmenAdresse_SchreibenUndLesen()
            Dim objDA = DA([Shared].SqlServerStandIn.Password)
            Dim strTabelle As String = objDA.GetTableName("Firmen", "Adressen")
            Assert.True(objDA.GetTableExists("Firmen", "Adressen"))
            ' The dictionary keys carry no @ while the SQL names @Name1 and @Ort, and the table
            ' name comes from GetTableName instead of being written out.
            objDA.DBNonQuery("Firmen", "INSERT INTO " & strTabelle & " (Name1, Ort) VALUES (@Name1, @Ort)",
                             New Dictionary(Of String, Object) From {{"Name1", "Dachdeckerei Muster"}, {"Ort", "Hannover"}})
            ' CStr turns the scalar result into text so it can be compared with the inserted town.
            Assert.Equal("Hannover", Global.Common.Classes.DataAccess.CStr(objDA.DBScalar("Firmen", "SELECT Ort FROM " & strTabelle & " WHERE Name1 = @Name1",
                                                                                         New Dictionary(Of String, Object) From {{"Name1", "Dachdeckerei Muster"}})))
        End Sub

        <Fact>
        Public Sub DataAccess_FalschesPasswort_KeineVerbindung()
            Dim strErr As String = ""
            ' A refused login makes CheckDBConnection return False and put a message into strErr
            ' instead of throwing.
            Assert.False(DA("falsch").CheckDBConnection("Firmen", strErr))
            Assert.NotEqual("", strErr)
        End Sub

        <Fact>
        Public Sub IniFileHelper_SchreibenLesenLeeren()
            Dim strIni As String = Path.Combine(Path.GetTempPath(), "common-" & Guid.NewGuid().ToString("N") & ".ini")
            Assert.True(Global.Common.Classes.IniFileHelper.WriteToIni("Version", "SQLServer", "127.0.0.1,1433", strIni))
            Assert.Equal("127.0.0.1,1433", Global.Common.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "", strIni))
            Assert.Equal("127.0.0.1,1433", Global.Common.Classes.IniFileHelper.ReadSection("Version", strIni)("SQLServer"))
            ' Once the section is cleared, ReadFromIni falls back to the default passed as its
            ' third argument.
            Assert.True(Global.Common.Classes.IniFileHelper.ClearSection("Version", strIni))
            Assert.Equal("leer", Global.Common.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "leer", strIni))
        End Sub

        <Fact>
        Public Sub FileHelper_AppendAllLines_JedeZeileEigen()
            Dim strDatei As String = Path.Combine(Path.GetTempPath(), "common-" & Guid.NewGuid().ToString("N") & ".txt")
            Assert.True(Global.Common.Classes.FileHelper.AppendAllLines(strDatei, New List(Of String) From {"a", "b"}))
            ' The first call creates the file, and the second appends after the existing lines, so
            ' each of the three values ends up on its own line.
            Assert.True(Global.Common.Classes.FileHelper.AppendAllLines(strDatei, New List(Of String) From {"c"}))
            Assert.Equal({"a", "b", "c"}, File.ReadAllLines(strDatei))
        End Sub

    End Class

End Namespace
