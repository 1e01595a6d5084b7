' Partial class implementing ILeistungBildRepository; its parameterless constructor performs no
' initialization.
Imports MeldaRo.Interfaces
Imports MeldaRo.Entities

Namespace Repositories
    Partial Public Class LeistungBildRepositoryMock : Implements ILeistungBildRepository

        Public Sub New()

        End Sub

    End Class
End Namespace
