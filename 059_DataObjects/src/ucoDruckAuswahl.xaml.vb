Imports Telerik.Windows.Controls


Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl

End Class   ' Class DruckAuswahl
