Namespace Interfaces
    Public Interface ITabelle
        ''' <summary>
        ''' Returns one dictionary per record read from the file at the given path.
        ''' </summary>
        Function AusDateiLesen(ByVal pstrDateiPfad As String) As List(Of Dictionary(Of String, Object))

        Sub InDateiSchreiben(ByVal pstrDateiPfad As String)

    End Interface
End Namespace
