Namespace Common.VB.Interfaces
    ''' <summary>
    ''' The message-box service of a program (SuchMasken.Classes.DialogService): the dialogs of IDialogServiceBase
    ''' and the inner call that shows the box.
    ''' </summary>
    Public Interface IDialogService
        Inherits IDialogServiceBase

        Function ShowMsgIntern(pstrMessageBoxText As String, pstrCaption As String, penuButton As MsgButton, penuIcon As MsgImage, penuDefaultResult As MsgResult) As MsgResult
    End Interface
End Namespace
