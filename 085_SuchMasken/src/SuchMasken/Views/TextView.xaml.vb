' Code-behind for a user control that only loads its XAML-defined layout.
Imports System.Windows.Controls

Namespace SuchMasken.Views

    Public Class TextView
        Inherits UserControl

        Public Sub New()
            InitializeComponent()
        End Sub

    End Class

End Namespace
