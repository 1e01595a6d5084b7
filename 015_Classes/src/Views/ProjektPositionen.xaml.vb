' Code-behind for a user control that only loads its markup.
Namespace Views
Public Class ProjektPositionen
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
