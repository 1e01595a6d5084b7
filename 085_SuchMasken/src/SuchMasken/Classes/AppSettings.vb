' Reads a server path from a LocalMachine registry value through RegistryHelper.GetRegString32,
' giving an empty string when none is set and otherwise the path with every trailing backslash
' removed.
Imports Common.VB.Classes
Imports Microsoft.Win32

Namespace SuchMasken.Classes
Public Class AppSettings

    ''' <summary>Liefert den Pfad auf dem Server</summary>
    Public Shared ReadOnly Property VelvelorPathServer As String
        Get
            Dim strPfadServer = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
            If String.IsNullOrEmpty(strPfadServer) Then Return String.Empty
            Return strPfadServer.TrimEnd("\"c)
        End Get
    End Property

End Class
End Namespace
