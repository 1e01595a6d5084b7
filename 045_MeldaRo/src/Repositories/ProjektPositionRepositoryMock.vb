Imports MeldaRo.Interfaces
Imports MeldaRo.Entities
Imports PABaseLib.GlobalEnums

Namespace Repositories

    ''' <summary>
    ''' This in-memory repository mimics the functionality of a backend for ProjektPositions. Implements the IProjektPositionRepository.
    ''' </summary>
    Partial Public Class ProjektPositionRepositoryMock
        Implements IProjektPositionRepository

        Public Sub New()
        End Sub

    End Class

End Namespace
