Namespace Global.Common.VB.Classes
    ''' <summary>
    ''' Internet check of the VB parts: the answer of the INetConChecker that the licence checks use.
    ''' </summary>
    Public Class INetConHelper
        Public Shared Function IsInternetConnectionAvailable() As Boolean
            Return New Calvario.INetConCheck.INetConChecker().IsConnectedToInternet()
        End Function
    End Class
End Namespace
