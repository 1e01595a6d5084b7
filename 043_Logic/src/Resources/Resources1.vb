Namespace Resources
    ''' <summary>
    ''' The texts of the resource file Resources1 (not in the repository): the GDPdU DTD and the index.xml
    ''' template, shipped beside this file as gdpdu-01-09-2004.dtd and index.xml and embedded in the program.
    ''' </summary>
    Friend Module Resources1
        Public ReadOnly Property gdpdu_01_09_2004 As String
            Get
                Return ReadText("gdpdu-01-09-2004.dtd")
            End Get
        End Property

        Public ReadOnly Property index As String
            Get
                Return ReadText("index.xml")
            End Get
        End Property

        Private Function ReadText(pstrName As String) As String
            Using sr As New IO.StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(pstrName))
                Return sr.ReadToEnd()
            End Using
        End Function
    End Module
End Namespace
