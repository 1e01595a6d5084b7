Imports System.Windows
Imports System.Windows.Controls

Namespace Common.VB.Styles.Themes

    ''' <summary>
    ''' Header row of a window (095 UeberschussStunden): shows the title of the window it stands in.
    ''' </summary>
    Public Class CalvarioWindowsHeader
        Inherits TextBlock

        Public Sub New()
            AddHandler Loaded, Sub() Text = Window.GetWindow(Me)?.Title
        End Sub

    End Class

End Namespace
