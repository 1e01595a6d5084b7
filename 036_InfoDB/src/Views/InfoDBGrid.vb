Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Views

    ''' <summary>
    ''' The WPF grid of the InfoDBGrid ActiveX control: the info fields of the record (field of its configuration, value)
    ''' that its VM reads and writes.
    ''' </summary>
    Public Class InfoDBGrid
        Inherits UserControl

        Public ReadOnly Property VM As New ViewModels.InfoDBGridViewModel

        Public Sub New()
            Dim grid As New DataGrid With {.ItemsSource = VM.EingabeWerte, .AutoGenerateColumns = False}
            grid.Columns.Add(New DataGridTextColumn With {.Header = "Feld", .Binding = New Binding("Konfig.Datenfeld"), .IsReadOnly = True})
            grid.Columns.Add(New DataGridTextColumn With {.Header = "Wert", .Binding = New Binding("Wert")})
            Content = grid
        End Sub

    End Class

End Namespace
