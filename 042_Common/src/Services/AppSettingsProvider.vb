' Turns command-line arguments of the form Key=Value into an AppSettings object. The constructor
' rejects null and copies the arguments into a list. GetAppSettings parses that list anew on each
' call and derives OcrToolServerPath from VelvelorServerPath.
Imports System.IO

Namespace Services
Public Class AppSettingsProvider

    Public ReadOnly Property CmdLineArgs As List(Of String)

    Public Sub New(cmdLineArgs As IEnumerable(Of String))
        If (cmdLineArgs Is Nothing) Then
            Throw New ArgumentNullException(NameOf(cmdLineArgs))
        End If

        Me._CmdLineArgs = cmdLineArgs.ToList()
    End Sub

    Public Function GetAppSettings() As AppSettings
        Dim argDictionary As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

        For Each cmdLineArg In CmdLineArgs
            ' Only the first = splits. For example, SqlPasswort=a=b gives key SqlPasswort and
            ' value a=b, and an argument without = gets an empty value.
            Dim equalIndex = cmdLineArg.IndexOf("=")
            Dim argKey As String = If(equalIndex < 0, cmdLineArg, cmdLineArg.Substring(0, equalIndex))
            Dim argValue As String = If(equalIndex < 0, "", cmdLineArg.Substring(equalIndex + 1))
            ' Keys compare case-insensitively, so a repeated key such as sqlserver and SqlServer
            ' makes Add throw.
            argDictionary.Add(argKey, argValue)
        Next

        Dim result As New AppSettings()

        argDictionary.TryGetValue(NameOf(AppSettings.SqlServer), result.SqlServer)
        argDictionary.TryGetValue(NameOf(AppSettings.SqlUser), result.SqlUser)
        argDictionary.TryGetValue(NameOf(AppSettings.SqlPasswort), result.SqlPasswort)

        argDictionary.TryGetValue(NameOf(AppSettings.VelvelorServerPath), result.VelvelorServerPath)

        ' Trailing backslashes are removed so that the relative \.. step below climbs exactly one
        ' folder; a missing value becomes an empty string.
        result.VelvelorServerPath = If(result.VelvelorServerPath, "").TrimEnd("\"c)

        ' Example: \\srv\share\Velvelor\ gives \\srv\share\WinArchivDMS\WinArchivDmsOcrTool.
        result.OcrToolServerPath = Path.GetFullPath(result.VelvelorServerPath & "\..\WinArchivDMS\WinArchivDmsOcrTool")

        Return result
    End Function

End Class
End Namespace
