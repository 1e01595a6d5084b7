' Code-behind for a ViewBase-derived view that only loads its XAML layout.
Imports System.Windows
Imports System.Windows.Controls


Namespace Views
    Partial Public Class ArtikelView
        Inherits ViewBase
        ''' <summary>
        ''' Named controls from the XAML stay Nothing until InitializeComponent has run.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub
    End Class
End Namespace
