' Test fixture: starts the SQL Server stand-in (stubs/SqlServer) on a free port with a temporary data folder,
' runs the given init scripts ("NAME=FILE", FILE relative to the repo root) and stops it on Dispose.
' For xunit class fixtures derive from it: Class VelvelorDb : Inherits SqlServerStandIn : Sub New() : MyBase.New("Velvelor=db/Velvelor.sql") : End Sub : End Class
Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace [Shared]
    Public Class SqlServerStandIn
        Implements IDisposable

        Public Const User As String = "sa"
        Public Const Password As String = "Velvelor!1"

        Private ReadOnly _process As Process
        Private ReadOnly _log As New StringBuilder()

        Public ReadOnly Property Port As Integer
        Public ReadOnly Property DataFolder As String

        Public Sub New()
            Me.New(New String() {})
        End Sub

        Public Sub New(ParamArray inits As String())
            Dim dll = Path.Combine(RepoRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
            If Not File.Exists(dll) Then Throw New FileNotFoundException("Build stubs/SqlServer first (dotnet build stubs/SqlServer/SqlServer.csproj).", dll)
            DataFolder = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
            Dim args As New StringBuilder($"""{dll}"" --port 0 --data ""{DataFolder}""")
            For Each init In inits
                Dim eq = init.IndexOf("="c)
                args.Append($" --init ""{init.Substring(0, eq)}={Path.Combine(RepoRoot, init.Substring(eq + 1))}""")
            Next
            _process = New Process With {
                .StartInfo = New ProcessStartInfo("dotnet", args.ToString()) With {
                    .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}}
            Dim foundPort = 0
            Dim ready As New ManualResetEvent(False)
            AddHandler _process.OutputDataReceived,
                Sub(s, e)
                    If e.Data Is Nothing Then ready.Set() : Return
                    Dim m = Regex.Match(e.Data, "listening on 127\.0\.0\.1:(\d+)")
                    If m.Success Then foundPort = Integer.Parse(m.Groups(1).Value) : ready.Set()
                End Sub
            AddHandler _process.ErrorDataReceived,
                Sub(s, e)
                    If e.Data IsNot Nothing Then SyncLock _log : _log.AppendLine(e.Data) : End SyncLock
                End Sub
            _process.Start()
            _process.BeginOutputReadLine()
            _process.BeginErrorReadLine()
            If Not ready.WaitOne(TimeSpan.FromSeconds(120)) OrElse foundPort = 0 Then
                Dispose()
                Throw New InvalidOperationException("The SQL Server stand-in did not start: " & Log)
            End If
            Port = foundPort
        End Sub

        ''' <summary>What the stand-in wrote to stderr (failed init scripts, skipped statements).</summary>
        Public ReadOnly Property Log As String
            Get
                SyncLock _log
                    Return _log.ToString()
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property DataSource As String
            Get
                Return "127.0.0.1," & Port
            End Get
        End Property

        Public Function ConnectionString(Optional database As String = "master") As String
            Return $"Data Source={DataSource};Initial Catalog={database};User ID={User};Password={Password}"
        End Function

        ''' <summary>The folder holding Enterprise.sln, found by walking up from the test assembly's folder.</summary>
        Public Shared ReadOnly Property RepoRoot As String
            Get
                Dim start = Path.GetDirectoryName(GetType(SqlServerStandIn).Assembly.Location)
                Dim dir As New DirectoryInfo(start)
                While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "Enterprise.sln"))
                    dir = dir.Parent
                End While
                If dir Is Nothing Then Throw New DirectoryNotFoundException("Enterprise.sln not found above " & start)
                Return dir.FullName
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not _process.HasExited Then _process.Kill() : _process.WaitForExit(10000)
            Catch ex As InvalidOperationException
            End Try
            _process.Dispose()
            ' a later stand-in may get this port again: pooled connections to this one must not be handed to it
            System.Data.SqlClient.SqlConnection.ClearAllPools()
            Try
                If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
            Catch ex As IOException
            End Try
        End Sub
    End Class
End Namespace
