' Declares a class implementing IWLGruppeRepository, built through a parameterless constructor.
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories

    Partial Public Class WLGruppeRepositoryMock : Implements IWLGruppeRepository

        ''' <summary>
        ''' Takes no arguments and sets no state.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
