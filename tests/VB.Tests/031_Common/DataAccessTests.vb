' Pins the DataAccess rules its callers depend on: how table names are formed for each database
' type, which logical names go to the global database and which go to a company database named
' after FirmenNr, how the shared converters treat Nothing and DBNull, and, on a live SQL Server
' fixture, that global and company names reach separate databases and that a refused login comes
' back as error text.
Imports Common.VB.Classes
Imports Xunit

''' <summary>Common.VB.Classes.DataAccess (031's copy, built in Common.VB): the rules its callers rest on.</summary>
Public Class DataAccessTests

    <Fact>
    Public Sub TableNames_SqlPrefixesTheDatabase_JetPassesThrough_UnderEveryProviderName()
        ' All four SQL spellings of the enum prefix the name, so "Projek" with "Nachtrag" gives
        ' "Projek_Nachtrag".
        For Each t In {DataAccess.EnumDBType.SQL, DataAccess.EnumDBType.SQLSERVER, DataAccess.EnumDBType.MSSQL, DataAccess.EnumDBType.SQL_Server}
            Assert.Equal("Projek_Nachtrag", New DataAccess With {.DBType = t}.GetTableName("Projek", "Nachtrag"))
        Next
        ' The four Jet and Access spellings return the table name alone.
        For Each t In {DataAccess.EnumDBType.JET, DataAccess.EnumDBType.Access, DataAccess.EnumDBType.MSAccess, DataAccess.EnumDBType.JETENGINE}
            Assert.Equal("Nachtrag", New DataAccess With {.DBType = t}.GetTableName("Projek", "Nachtrag"))
        Next
    End Sub

    <Fact>
    Public Sub GlobalDatabases_HaveNoCompanySuffix_CompanyDatabasesTakeFirmenNrAsThreeDigits()
        ' FirmenNr 7 is padded to three digits, which gives Velvelor007 for company names.
        Dim da As New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = "127.0.0.1,1433", .User = "sa", .Password = "pw", .FirmenNr = 7}

        ' Velvelor, cd12 and xVELVELORGlobal (whatever their case) go to the unsuffixed global
        ' database; Projek and cdAdres go to the company one.
        Assert.Contains("Database='Velvelor';", da.GetDBConString("Velvelor"))
        Assert.Contains("Database='Velvelor';", da.GetDBConString("cd12"))
        Assert.Contains("Database='Velvelor';", da.GetDBConString("xVELVELORGlobal"))
        Assert.Contains("Database='Velvelor007';", da.GetDBConString("Projek"))
        Assert.Contains("Database='Velvelor007';", da.GetDBConString("cdAdres"))
        ' A full name joins the database, the dbo schema and the prefixed table: Velvelor with
        ' Firma gives Velvelor.dbo.Velvelor_Firma.
        Assert.Equal("Velvelor.dbo.Velvelor_Firma", da.GetFullTableName("Velvelor", "Firma"))
        Assert.Equal("Velvelor007.dbo.PLeist_Materialauflistung", da.GetFullTableName("PLeist", "Materialauflistung"))
        ' An empty name does not count as global.
        Assert.False(da.IsGlobalDB(""))
    End Sub

    <Fact>
    Public Sub Converters_TurnNothingAndDBNullIntoDefaults_AndConvertValues()
        For Each v In {Nothing, DBNull.Value}
            Assert.Equal("", DataAccess.CStr(v))
            Assert.Equal(0, DataAccess.CInt(v))
            Assert.Equal(0.0, DataAccess.CDbl(v))
            Assert.False(DataAccess.CBool(v))
            Assert.Equal(CByte(0), DataAccess.CByte(v))
            Assert.Equal(0L, DataAccess.CLng(v))
        Next
        ' CDate returns a nullable value, Nothing for DBNull, so .Value is read only when a date
        ' was given.
        Assert.Null(DataAccess.CDate(DBNull.Value))

        Assert.Equal("V100", DataAccess.CStr("V100"))
        ' The converters cross numeric types: Long 42 to Integer, Decimal 2.5 to Double, Short 3
        ' to Byte.
        Assert.Equal(42, DataAccess.CInt(42L))
        Assert.Equal(2.5, DataAccess.CDbl(2.5D))
        Assert.True(DataAccess.CBool(True))
        Assert.Equal(CByte(3), DataAccess.CByte(CShort(3)))
        Assert.Equal(New Date(2024, 5, 1), DataAccess.CDate(New Date(2024, 5, 1)).Value)
    End Sub

End Class

''' <summary>DataAccess against the SQL Server stand-in: each logical database name reaches its own database.</summary>
Public Class DataAccessSqlTests
    Implements IClassFixture(Of DataAccessSqlTests.Databases)

    Public Class Databases
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    Private ReadOnly _Sql As Databases

    Public Sub New(pSql As Databases)
        _Sql = pSql
    End Sub

    <Fact>
    Public Sub GlobalAndCompanyNames_ReachTheirOwnDatabase_WrongPasswordIsReported()
        Dim da As New DataAccess With {.DBType = DataAccess.EnumDBType.SQLSERVER, .Server = _Sql.DataSource, .User = Databases.User, .Password = Databases.Password, .FirmenNr = 1}

        ' Firma exists only in the global database and Nachtrag only in the company database, so
        ' the crossed lookups are False.
        Assert.True(da.GetTableExists("Velvelor", "Firma"))
        Assert.True(da.GetTableExists("Projek", "Nachtrag"))
        Assert.False(da.GetTableExists("Projek", "Firma"))
        Assert.False(da.GetTableExists("Velvelor", "Nachtrag"))

        Dim strErr As String = ""
        ' With the wrong password CheckDBConnection returns False and fills strErr, which is
        ' passed by reference, with the server's message.
        da.Password = "falsch"
        Assert.False(da.CheckDBConnection("Projek", strErr))
        Assert.Contains("Login failed", strErr)
    End Sub

End Class
