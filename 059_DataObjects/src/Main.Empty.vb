Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.CompilerServices
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.TabControl

Partial Public Class Main
    Inherits System.Windows.Window

End Class
