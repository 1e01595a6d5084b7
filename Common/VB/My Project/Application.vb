Namespace My
    ''' <summary>
    ''' My.Application of the shared library (MyType Empty has none): the about box VersionInfo (062) shows the data
    ''' of the program that started, as the program's own My.Application.Info does.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MyApplication
        Friend ReadOnly Property Application As New Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase()
    End Module
End Namespace
