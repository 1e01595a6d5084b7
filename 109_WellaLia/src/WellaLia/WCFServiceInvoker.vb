Imports System.ServiceModel

Namespace WellaLia
''' <summary>
''' Calls a WCF service through a channel of the client endpoint endpointConfigurationName of the
''' program's configuration (system.serviceModel), with the service's user name credentials.
''' </summary>
Public Class WCFServiceInvoker(Of TChannel)

    Private ReadOnly _Factory As ChannelFactory(Of TChannel)

    Public Sub New(endpointConfigurationName As String, userName As String, password As String)
        _Factory = New ChannelFactory(Of TChannel)(endpointConfigurationName)
        _Factory.Credentials.UserName.UserName = userName
        _Factory.Credentials.UserName.Password = password
    End Sub

    Public Function Invoke(Of TResult)(action As Func(Of TChannel, TResult)) As TResult
        Dim channel As TChannel = _Factory.CreateChannel()
        Dim clientChannel = DirectCast(channel, IClientChannel)
        Try
            Dim result As TResult = action(channel)
            clientChannel.Close()
            Return result
        Catch
            clientChannel.Abort()
            Throw
        End Try
    End Function

End Class
End Namespace
