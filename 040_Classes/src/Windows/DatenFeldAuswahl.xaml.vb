' Lets a click anywhere on a data-field grid row toggle that row's chkAusw checkbox. RowLoaded
' attaches the row's mouse handler, and the cancel button closes the window. Errors are shown in a
' message box instead of propagating.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Namespace Windows
Public Class DatenFeldAuswahl


    ''' <summary>
    ''' Closes the window without touching the checkboxes.
    ''' </summary>
    Private Sub Evt_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reaches the checkbox through the row's first cell: it takes the cell content as a
    ''' FrameworkElement and looks up "chkAusw" by name. The first cell's template must contain a
    ''' CheckBox with that name, or the casts fail and an error box appears.
    ''' </summary>
    Private Sub Evt_GridViewRow_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim clickedRow As GridViewRow = TryCast(sender, GridViewRow)
            If Not IsNothing(clickedRow) Then
                Dim chkAusw = DirectCast(DirectCast(DirectCast((DirectCast(clickedRow, GridViewRowItem)).Cells(0), ContentControl).Content, FrameworkElement).FindName("chkAusw"), CheckBox)
                ' Maps unchecked (False) or indeterminate (Nothing) to True, and True to False.
                ' For Nothing: Nullable.Equals(Nothing, True) is False, and Not False gives True.
                chkAusw.IsChecked = Not Nullable.Equals(chkAusw.IsChecked, True)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' RowLoaded can fire again for the same row object. Removing the handler first keeps it
    ''' attached only once, so one click toggles the box once.
    ''' </summary>
    Private Sub Evt_radgrdDatenfelder_RowLoaded(sender As Object, e As Telerik.Windows.Controls.GridView.RowLoadedEventArgs)
        Try
            If Not IsNothing(e.Row) Then
                DirectCast(e.Row, UIElement).RemoveHandler(UIElement.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_MouseLeftButtonDown))
                ' The final True makes the handler run even when the grid has already marked the
                ' click as handled.
                DirectCast(e.Row, UIElement).AddHandler(UIElement.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_MouseLeftButtonDown), True)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub


End Class
End Namespace
