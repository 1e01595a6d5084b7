' Picks a row style for a Telerik grid row from the item's position in the grid's item list, so
' rows alternate between RowStyle and AlternateRowStyle.
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls

Namespace Common.VB.Classes

    Public Class AlternateRowStyleSelector
        Inherits StyleSelector

        Public Property AlternateRowStyle As System.Windows.Style
        Public Property RowStyle As System.Windows.Style

        Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As System.Windows.Style
            ' The container must be a GridViewRow, because any other container makes the CType
            ' cast throw.
            Dim dataControl As Telerik.Windows.Controls.DataControl = CType(container, Telerik.Windows.Controls.GridView.GridViewRow).GridViewDataControl
            Dim itemIndex As Integer = dataControl.Items.IndexOf(item)
            ' Index 0 (the first row) gets RowStyle and index 1 gets AlternateRowStyle. An item
            ' that isn't found gives -1, and -1 Mod 2 is -1, so that item gets AlternateRowStyle.
            If itemIndex Mod 2 = 0 Then
                Return Me.RowStyle
            Else
                Return Me.AlternateRowStyle
            End If
        End Function

    End Class
End Namespace
