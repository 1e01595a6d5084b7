Public Class WoPlAction

    ''' <summary>What the week views do with a drop (the numbers their Select Case reads).</summary>
    Public Enum Actions
        InsertProjekt = 1
        InsertStandardProjekt = 2
        InsertMA = 3
        InsertFzMs = 4
        MoveProject = 5
    End Enum

    Public Property Action As Integer
    ''' <summary>
    ''' Typed as Object, so readers must cast each content value themselves.
    ''' </summary>
    Public Property Content1 As Object
    Public Property Content2 As Object
    Public Property Content3 As Object
    Public Property Content4 As Object
    Public Property Source As String

End Class
