Imports Telerik.Windows.Controls

Partial Public Class Zeitwerte
	Inherits System.Windows.Window

End Class
