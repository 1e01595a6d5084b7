Partial Public Class AuswertungAuslastung
    Inherits System.Windows.Window

    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    Friend WithEvents radcalAuswertungJahresübersicht As Global.Telerik.Windows.Controls.RadCalendar

    Friend WithEvents txbLegende As Global.System.Windows.Controls.TextBlock
End Class
