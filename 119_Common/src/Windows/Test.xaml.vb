' Code-behind for a test window whose constructor fills three Telerik list boxes, one per tab,
' with twenty numbered items each.
Imports System.Windows
Imports Telerik.Windows.Controls

Namespace Windows
Public Class Test
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Tab1:
        With radlst1
            ' Clearing first replaces any items declared in XAML instead of appending to them.
            .Items.Clear()
            For i As Integer = 1 To 20
                ' The range 1 To 20 is inclusive, so labels run from "Item-1" to "Item-20".
                .Items.Add(New RadListBoxItem With {.Content = "Item-" & i.ToString})
            Next
        End With
        ' Tab2:
        With radlst2
            .Items.Clear()
            For i As Integer = 1 To 20
                .Items.Add(New RadListBoxItem With {.Content = "Item-" & i.ToString})
            Next
        End With
        ' Tab3:
        With radlst3
            .Items.Clear()
            For i As Integer = 1 To 20
                .Items.Add(New RadListBoxItem With {.Content = "Item-" & i.ToString})
            Next
        End With

    End Sub

End Class
End Namespace
