Namespace Classes.Interfaces
    ''' <summary>
    ''' The dialogs of the launcher (DialogService): the message, error and option boxes of IDialogServiceBase.
    ''' </summary>
    Public Interface IDialogService
        Inherits Common.VB.Interfaces.IDialogServiceBase
    End Interface
End Namespace
