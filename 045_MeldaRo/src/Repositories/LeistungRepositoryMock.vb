' Declares a partial class implementing ILeistungRepository, built through a parameterless
' constructor.
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Namespace Repositories

    Partial Public Class LeistungRepositoryMock
        Implements ILeistungRepository

        ''' <summary>
        ''' Takes no arguments and initializes nothing.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
