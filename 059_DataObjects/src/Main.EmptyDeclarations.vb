Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Controls
Imports System.Windows

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Declarations"

#End Region

End Class
