Namespace My.Resources
    ''' <summary>
    ''' Texts of the shared dialogs (FindList buttons), read by the XAML through x:Static.
    ''' </summary>
    Friend Module Resources
        Public ReadOnly Property Übernehmen As String = "Übernehmen"
        Public ReadOnly Property Abbrechen As String = "Abbrechen"
    End Module
End Namespace
