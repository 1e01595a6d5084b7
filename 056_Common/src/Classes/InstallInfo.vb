Imports Common.VB.Classes

Namespace Classes
''' <summary>
''' Pfade der Velvelor-Installation: Server-Pfad aus HKLM\Software\Codex\Pfade (Wert "Velvelor") und die
''' calsavex.ini darin.
''' </summary>
Public Class InstallInfo

    Public Function GetVelvelorPathServer() As String
        Return RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
    End Function

    Public Function GetCalsavexIniFilePath() As String
        Return GetVelvelorPathServer().TrimEnd("\"c) & "\calsavex.ini"
    End Function

End Class
End Namespace
