Imports EvdaVel.Shared.Interfaces

Namespace Classes
    ''' <summary>
    ''' Creates the synchronisation service (EvdaVel.Synchro.dll, part 104), which this contract can't
    ''' reference: the assembly is loaded by name from the program's folder.
    ''' </summary>
    Public Class SynchroServiceFactory
        Public Shared Function Create() As ISynchroService
            Return DirectCast(Activator.CreateInstance(Type.GetType("EvdaVel.Synchro.SynchroService, EvdaVel.Synchro", True)), ISynchroService)
        End Function
    End Class
End Namespace
