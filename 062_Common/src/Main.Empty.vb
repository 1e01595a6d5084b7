Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Documents.Model
Imports System.Management
Imports System.Data.SqlClient

Partial Public Class Main
    Inherits System.Windows.Window


End Class
