Namespace My.Resources
    ''' <summary>
    ''' Texts of the dialog, read by the XAML through x:Static (the window title).
    ''' </summary>
    Friend Module Resources
        Public ReadOnly Property AppName As String = "Ausschreiben.de"
    End Module
End Namespace
