''' <summary>
''' Starts WinMailPro.exe from the client path through the shell, passing a licensed flag and the
''' openUI choice as lowercase text.
''' </summary>
Public Class WinMailPro
    Public Shared Sub Launch(openUI As Boolean)
        Dim wpProcStartInfo As New ProcessStartInfo(AppSettings.VelvelorPathClient & "WinMailPro\WinMailPro.exe")
        Dim llvarA As String = "--licensed=true --openUI=" & openUI.ToString().ToLower()
        wpProcStartInfo.Arguments = llvarA
        wpProcStartInfo.UseShellExecute = True
        Process.Start(wpProcStartInfo)

    End Sub

End Class
