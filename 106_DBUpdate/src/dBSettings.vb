''' <summary>
''' Holds the server, login, password and database name, and builds a SQL Server connection string
''' from them with SQL authentication (integrated security off). Copy overwrites all four values
''' from another instance.
''' </summary>
Public Class DbSettings

    Public Property Server As String
    Public Property User As String
    Public Property Password As String
    Public Property InitialDb As String

    Public Sub New()
    End Sub

    Public Sub Copy(sourceObj As DbSettings)
        _Server = sourceObj._Server
        _User = sourceObj._User
        _Password = sourceObj._Password
        _InitialDb = sourceObj._InitialDb
    End Sub

    Public Function GetConnectionString() As String

        Dim dbConStr As New SqlClient.SqlConnectionStringBuilder
        dbConStr.DataSource = Server
        dbConStr.InitialCatalog = InitialDb
        dbConStr.UserID = User
        dbConStr.Password = Password
        dbConStr.IntegratedSecurity = False

        Return dbConStr.ConnectionString

    End Function

End Class
