Partial Public Class ProjektÜbersichtGeräte
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents radschedProjektKalender As Global.Telerik.Windows.Controls.RadScheduleView

    Friend WithEvents radschedViewTimeLineProjektÜbersicht As Global.Telerik.Windows.Controls.TimelineViewDefinition
End Class
