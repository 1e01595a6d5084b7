' Code-behind with no members; whatever this menu bar shows or does is defined in its XAML markup.
Imports System.Windows.Media.Animation
Imports BZP.BZP
Imports Common.VB
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Windows.Controls.ScheduleView

Public Class StammMenubar

End Class
