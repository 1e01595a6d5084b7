' Passes the command-line arguments to the single-instance wrapper, which runs the application.
Imports Common.VB.Classes.SingleInstanceApplication

Public Class Program

    <STAThread>
    Public Shared Sub Main(ByVal args() As String)
        Dim wrapper = New SingleInstanceApplicationWrapper()
        wrapper.Run(args)
    End Sub

End Class
