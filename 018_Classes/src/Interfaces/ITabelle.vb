Namespace Interfaces
    Public Interface ITabelle
        ''' <summary>
        ''' Returns one dictionary per record read from the file at the given path.
        ''' </summary>
        Function AusDateiLesen(ByVal pstrDateiPfad As String) As List(Of Dictionary(Of String, Object))

        Sub InDateiSchreiben(ByVal pstrDateiPfad As String)

        ''' <summary>
        ''' Fills the table from the database.
        ''' </summary>
        Function AusDBLesen() As AlvaRiaResult

        ''' <summary>
        ''' Writes the given records (as returned by AusDateiLesen) to the database.
        ''' </summary>
        Sub InDBSchreiben(ByVal plstImportBuchungen As List(Of Dictionary(Of String, Object)))

    End Interface
End Namespace
