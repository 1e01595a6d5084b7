Namespace Common.Dialogs

  ''' <summary>
  ''' The modal window that this part's FindList is declared with: the one Common.VB builds (Common.VB.Dialogs).
  ''' </summary>
  Public Class ModalInteropWindow
    Inherits Common.VB.Dialogs.ModalInteropWindow
  End Class

End Namespace
