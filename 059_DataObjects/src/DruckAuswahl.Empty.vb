Imports System.Windows.Documents
Imports System.Windows.Xps
Imports System.Windows.Markup
Imports System.Xml.Serialization
Imports Telerik.Windows.Controls.GridViewAggregateFunctions
Imports System.Drawing.Printing
Imports LIC_Check_Interfaces
Imports System.Data.SqlClient

Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl

End Class
