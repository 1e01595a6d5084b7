Imports Common.VB.Interfaces

Namespace Classes
    ''' <summary>
    ''' The program's message-box service (Classes.DialogService). It stands in Classes, not Classes.Interfaces, so that
    ''' it wins over Common.VB.Interfaces.IDialogService, which the same files import.
    ''' </summary>
    Public Interface IDialogService
        Inherits IDialogServiceBase
    End Interface
End Namespace
