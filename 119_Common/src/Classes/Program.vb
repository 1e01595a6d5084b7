' Entry point: runs the application on an STA thread through a single-instance wrapper, passing
' the arguments on.
Imports Microsoft.VisualBasic.ApplicationServices

Namespace Classes
Public Class Program
    <STAThread()>
    Public Shared Sub Main(ByVal args As String())
        Dim wrapper As New Common.VB.Classes.SingleInstanceApplication.SingleInstanceApplicationWrapper()
        wrapper.Run(args)
    End Sub
End Class
End Namespace
