Imports EvdaVel.Shared.Interfaces

Namespace Classes
    ''' <summary>
    ''' Creates the client of the EvdaVel cloud service (EvdaVel.ServiceClient.dll, part 057), which this
    ''' contract can't reference: the assembly is loaded by name from the program's folder.
    ''' </summary>
    Public Class EvdaVelServiceClientFactory
        Public Shared Function Create() As IEvdaVelServiceClient
            Return DirectCast(Activator.CreateInstance(Type.GetType("EvdaVel.ServiceClient.EvdaVelServiceClient, EvdaVel.ServiceClient", True)), IEvdaVelServiceClient)
        End Function
    End Class
End Namespace
