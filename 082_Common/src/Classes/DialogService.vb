' Passes the program's own button, icon and result enums to CdMsgBox as the WPF MessageBox enums
' and converts the answer back. It also opens the settings window modally. Callers reach it
' through the shared Instance.
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces

Namespace Classes
    ''' <summary>
    ''' The program's dialogs: message boxes (CdMsgBox) and the settings window.
    ''' </summary>
    Public Class DialogService
        Public Shared ReadOnly Property Instance As New DialogService

        Public Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult
            ' The casts convert by number, so MsgButton, MsgImage and MsgResult must keep the
            ' values of MessageBoxButton, MessageBoxImage and MessageBoxResult. For example,
            ' MsgButton.OK must equal MessageBoxButton.OK, which is 0.
            Return CType(CdMsgBox.ShowErr(pEx, pstrExtraInfo, CType(penuButton, System.Windows.MessageBoxButton)), MsgResult)
        End Function

        Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult
            Return CType(CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, CType(penuButton, System.Windows.MessageBoxButton), CType(penuIcon, System.Windows.MessageBoxImage), CType(penuDefaultResult, System.Windows.MessageBoxResult)), MsgResult)
        End Function

        ''' <summary>
        ''' Same as the short form, plus a details text and its caption for CdMsgBox.
        ''' </summary>
        Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult
            Return CType(CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, CType(penuButton, System.Windows.MessageBoxButton), CType(penuIcon, System.Windows.MessageBoxImage), CType(penuDefaultResult, System.Windows.MessageBoxResult)), MsgResult)
        End Function

        ''' <summary>
        ''' Shows the settings window on the main window's view model; its folder buttons write into it.
        ''' </summary>
        Public Sub ShowDlgEinstellungen(pVM As ViewModels.MainWindowViewModel)
            ' ShowDialog blocks until the window closes, and as Owner the main window stays behind
            ' it. The dialog result is not read.
            Dim dlg As New Windows.Einstellungen With {.DataContext = pVM, .Owner = System.Windows.Application.Current.MainWindow}
            dlg.ShowDialog()
        End Sub
    End Class
End Namespace
