Imports System.Windows.Controls

Namespace Events

    ''' <summary>
    ''' The menu item that was clicked in Views.CodexMenu.
    ''' </summary>
    Public Class CodexMenuItemClickEventArgs
        Inherits EventArgs

        Public Sub New(pMenuItem As MenuItem)
            MenuItem = pMenuItem
        End Sub

        Public ReadOnly Property MenuItem As MenuItem

    End Class

End Namespace
