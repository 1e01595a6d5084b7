' Code-behind for a WPF window whose constructor only loads its XAML layout.
Imports System.Windows


Namespace Views
    Partial Public Class DialogView
        Inherits Window
        ''' <summary>
        ''' InitializeComponent must run before any control declared in the XAML is used.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub
    End Class
End Namespace
