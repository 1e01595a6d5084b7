' Runs AppConfigTool.exe as a separate mono process against a throwaway Ziel.exe and its
' Ziel.exe.config, then checks the exit code, the printed text and the XML left on disk. xUnit
' builds a new instance of the class for each test, so the constructor gives every test its own
' temporary folder with a config holding one appSettings entry (Server=alt), and Dispose removes
' that folder afterwards. Run quotes and joins the arguments and returns the exit code with the
' output, and Config reloads the file after the runs.
Imports System.Diagnostics
Imports System.IO
Imports System.Xml.Linq
Imports Xunit

''' <summary>010 AppConfigTool as a user starts it: AppConfigTool.exe Command=… ExeFilePath=… on an .exe.config made here.</summary>
Public Class AppConfigToolTests
    Implements IDisposable

    Private ReadOnly _strFolder As String = Path.Combine(Path.GetTempPath(), "appconfigtool-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _strExe As String

    Public Sub New()
        Directory.CreateDirectory(_strFolder)
        _strExe = Path.Combine(_strFolder, "Ziel.exe")
        ' Copying the test assembly gives ExeFilePath a real .exe file, with its config written
        ' beside it in the next line.
        File.Copy(GetType(AppConfigToolTests).Assembly.Location, _strExe)
        File.WriteAllText(_strExe & ".config", "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings><add key=""Server"" value=""alt"" /></appSettings></configuration>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_strFolder, True)
    End Sub

    Private Function Run(ParamArray pArgs As String()) As (Code As Integer, Message As String)
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(AppConfigToolTests).Assembly.Location), "AppConfigTool.exe")
        ' Each argument is wrapped in double quotes so that a value with spaces or semicolons,
        ' such as the connection string, reaches the tool as one argument.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", pArgs.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            ' The message is all of standard error followed by all of standard output, and both
            ' are read to the end before the wait for exit.
            Dim strMessage = p.StandardError.ReadToEnd() & p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return (p.ExitCode, strMessage)
        End Using
    End Function

    Private Function Config() As XElement
        Return XDocument.Load(_strExe & ".config").Root
    End Function

    <Fact>
    Public Sub SetAppSetting_SetConnStringSetting_SetLoadFromRemoteSources_ChangeTheConfig()
        Assert.Equal(0, Run("Command=SetAppSetting", "Key=Server", "Value=127.0.0.1,1433", "ExeFilePath=" & _strExe).Code)
        Assert.Equal(0, Run("Command=SetConnStringSetting", "Name=Velvelor", "ConnectionString=Data Source=127.0.0.1;User ID=sa", "ProviderName=System.Data.SqlClient", "ExeFilePath=" & _strExe).Code)
        Assert.Equal(0, Run("Command=SetLoadFromRemoteSources", "Enable=true", "ExeFilePath=" & _strExe).Code)

        Dim root = Config()
        Assert.Equal({"Server=127.0.0.1,1433"}, root.Element("appSettings").Elements("add").Select(Function(e) e.@key & "=" & e.@value))
        Dim conn = root.Element("connectionStrings").Element("add")
        Assert.Equal({"Velvelor", "Data Source=127.0.0.1;User ID=sa", "System.Data.SqlClient"}, {conn.@name, conn.@connectionString, conn.@providerName})
        Assert.Equal("true", root.Element("runtime").Element("loadFromRemoteSources").@enabled)
    End Sub

    <Fact>
    Public Sub MissingKey_MissingEnable_UnknownCommand_ExitMinus1_WithTheMessage_ConfigUnchanged()
        Dim strBefore = File.ReadAllText(_strExe & ".config")

        Dim res = Run("Command=SetAppSetting", "Value=1", "ExeFilePath=" & _strExe)
        ' On Unix a process exit status keeps only its low 8 bits, so an exit code of -1 arrives
        ' here as 255.
        Assert.Equal(255, res.Code) ' -1
        Assert.Contains("Parameter 'Key' fehlt.", res.Message)

        res = Run("Command=SetLoadFromRemoteSources", "ExeFilePath=" & _strExe)
        Assert.Equal(255, res.Code)
        Assert.Contains("InvalidOperationException", res.Message) ' Enable.Value without a value

        res = Run("Command=Loeschen", "ExeFilePath=" & _strExe)
        Assert.Equal(255, res.Code)
        Assert.Contains("Der Befehl 'Loeschen' wurde nicht implementiert.", res.Message)

        ' The config must be byte-identical after all three failed runs.
        Assert.Equal(strBefore, File.ReadAllText(_strExe & ".config"))
    End Sub
End Class
