' Turns the startup command-line arguments into a case-insensitive key/value map and fills the
' shared AppSettings instance from it: SQL connection data, the user number and a directory read
' from the 32-bit registry view. When no arguments arrive or any step throws, a message box is
' shown and the application shuts down.
Imports System.Windows
Imports Common.VB.Classes

Partial Public Class Application

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            If Not GetAppSettings(e.Args) Then Me.Shutdown()
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Shutdown()
        End Try
    End Sub

    Private Function GetAppSettings(parrCmdLineArgs As String()) As Boolean
        Dim dicCmdArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For intNdx = 0 To parrCmdLineArgs.Length - 1

            Dim strCmdLineArg As String = parrCmdLineArgs(intNdx)

            ' Splits at the first equals sign only: "a=b=c" gives key "a" and value "b=c", and
            ' "Flag" gives key "Flag" with an empty value.
            Dim intPosEqualSign = strCmdLineArg.IndexOf("=")
            Dim strKey As String = If(intPosEqualSign < 0, strCmdLineArg, strCmdLineArg.Substring(0, intPosEqualSign))
            Dim strValue As String = If(intPosEqualSign < 0, "", strCmdLineArg.Substring(intPosEqualSign + 1))

            ' A key repeated in any letter case makes Add throw, which ends startup through the
            ' Catch in the startup handler.
            dicCmdArgs.Add(strKey, strValue)
        Next

        If dicCmdArgs.Count = 0 Then
            MessageBox.Show("Dieses Programm kann nicht direkt im Explorer gestartet werden." & ControlChars.NewLine & ControlChars.NewLine & _
                            "Änderungen an den WinArchivDMS-Einstellungen können in der Velvelor-Konfiguration vorgenommen werden.", _
                            "WinArchivDMSSettings - Hinweis", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        With Classes.AppSettings.Instance
            .DataAccess = New Common.VB.Classes.DataAccess With {.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL}
            ' The property is passed ByRef, so it is written back after the call: a missing key
            ' sets it to Nothing.
            dicCmdArgs.TryGetValue("SQLServer", .DataAccess.Server)
            dicCmdArgs.TryGetValue("SQLUser", .DataAccess.User)
            dicCmdArgs.TryGetValue("SQLPasswort", .DataAccess.Password)
            ' BenutzerNr is required: a missing key or a non-numeric value throws and ends startup
            ' the same way.
            .BenutzerNr = CInt(dicCmdArgs("BenutzerNr"))

            Dim strVelvelorDir = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor")
            ' The trailing backslash is trimmed because AppSettings appends "\calsavex.ini". A missing
            ' registry entry yields an empty path.
            .VelvelorPathServer = If(strVelvelorDir?.TrimEnd("\"c), "")
        End With

        Return True
    End Function

End Class
