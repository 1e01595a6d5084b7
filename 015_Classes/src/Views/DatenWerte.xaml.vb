' Code-behind for a view that copies its grid selection into the DatenWerteViewModel: each
' SelectionChanged builds a fresh collection of the selected DrohnenDaten and assigns it to
' SelectedDrohnenDatens.
Imports System.Windows.Controls
Imports ViewModels.SharedViewModels
Imports Telerik.Windows.Controls
Namespace Views
Public Class DatenWerte
    Inherits UserControl
    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub radgrdProjektPos_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs)
        Dim vm = CType(Me.DataContext, DatenWerteViewModel)
        Dim Grid = CType(sender, Telerik.Windows.Controls.RadGridView)
        Dim selDrs = New ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten)
        Grid.SelectedItems.ToList.ForEach(Sub(x) selDrs.Add(CType(x, ViewModels.DrohnenDaten)))
        vm.SelectedDrohnenDatens = selDrs
    End Sub
End Class
End Namespace
