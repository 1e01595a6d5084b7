' Extends the shared dialog contract with showing a data context as a titled dialog and theming a
' window.
Imports System.Windows
Imports Common.Interfaces

Namespace Interfaces
Public Interface IDialogService
  Inherits IDialogServiceBase

  Function ShowDlg(ByVal pDataContext As Object, ByVal pstrTitle As String, Optional ByVal pbolShowInTaskbar As Boolean = False) As Boolean
  Sub SetTelerikTheme(ByVal pDlg As Window, ByVal pstrTelerikTheme As String)
End Interface
End Namespace
