Public Class WoPlAction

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
