Namespace Common.VB.Classes
''' <summary>
''' Pfade der Velvelor-Installation aus HKLM\Software\Codex\Pfade: der Server-Pfad (Wert "Velvelor") mit der calsavex.ini
''' darin, und die Dateien der Office-Add-Ins (Werte "OneNoteAddIn", "WordAddIn"; leer, wenn nicht installiert).
''' </summary>
Public Class InstallInfo

    Public Function GetVelvelorPathServer() As String
        Return RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
    End Function

    Public Function GetCalsavexIniFilePath() As String
        Return GetVelvelorPathServer().TrimEnd("\"c) & "\calsavex.ini"
    End Function

    Public Function GetOneNoteAddInFilePath() As String
        Return If(RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "OneNoteAddIn", False), "")
    End Function

    Public Function GetWordAddInFilePath() As String
        Return If(RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "WordAddIn", False), "")
    End Function

End Class
End Namespace
