Imports System.Windows

Namespace Global.Common.Classes

    ''' <summary>
    ''' Error display of the tool (Program.vb): shows the error in the common message box.
    ''' </summary>
    Friend Class ErrorHelper

        Friend Shared Function ShowErr(pEx As Exception, pstrExtraInfo As String, penuButton As MessageBoxButton) As MessageBoxResult
            Return Global.Common.Dialogs.CdMsgBox.ShowErr(pEx, pstrExtraInfo, penuButton)
        End Function

    End Class

End Namespace
