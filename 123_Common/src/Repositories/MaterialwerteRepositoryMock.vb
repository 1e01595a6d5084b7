' Partial class implementing IMaterialwerteRepository, created through an empty parameterless
' constructor.
Namespace Repositories
    Partial Public Class MaterialwerteRepositoryMock
        Implements Interfaces.IMaterialwerteRepository

        ''' <summary>
        ''' Takes no arguments and does no setup.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class
End Namespace
