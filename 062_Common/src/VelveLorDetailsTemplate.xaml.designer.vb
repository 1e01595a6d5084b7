Partial Public Class VelveLorDetailsTemplate
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents txbPositionen As Global.System.Windows.Controls.TextBlock
End Class
