Namespace Events
    ''' <summary>
    ''' Asks the main window to delete reminders: only the user's own (NurEigene) or those of all users.
    ''' </summary>
    Public Class RequestErinnerungenLoeschenEventArgs
        Inherits EventArgs

        Public ReadOnly Property NurEigene As Boolean

        Public Sub New(pbolNurEigene As Boolean)
            NurEigene = pbolNurEigene
        End Sub
    End Class
End Namespace
