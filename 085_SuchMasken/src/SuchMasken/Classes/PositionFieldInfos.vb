' Describes the grid columns for listing Position objects, mapping each header to a Position
' property name with width, alignment and display format. The list is built on the first read of
' FieldInfos and cached.
Imports Common.VB.UserControls.FindListUserControl
Namespace SuchMasken.Classes
Public Class PositionFieldInfos

    Private _FieldInfos As List(Of FieldInfo)
    Public ReadOnly Property FieldInfos As List(Of FieldInfo)
        Get
            ' Later reads return the same list instance, so changes a caller makes to it persist.
            If IsNothing(_FieldInfos) Then
                Me._FieldInfos = GetFieldInfos()
            End If
            Return _FieldInfos
        End Get
    End Property

    Private Function GetFieldInfos() As List(Of FieldInfo)
        Dim listOfFields As New List(Of FieldInfo)

        'Grid columns
        listOfFields.Add(New FieldInfo With {.Header = "Pos.-Nr.", .FieldName = "PosNr", .Width = 50, .IsReadOnly = True, .IsVisible = True, .IsSortable = True})
        listOfFields.Add(New FieldInfo With {.Header = "Leist.-Nr.", .FieldName = "LeistNr", .Width = 71, .IsReadOnly = True, .IsVisible = True, .IsSortable = True})
        listOfFields.Add(New FieldInfo With {.Header = "Beschreibung", .FieldName = "Bezeichnung", .Width = 356, .IsReadOnly = True, .IsVisible = True, .IsSortable = True})
        ' "F2" is the standard fixed-point format with two decimals, right-aligned for numbers.
        listOfFields.Add(New FieldInfo With {.Header = "Menge", .FieldName = "Menge", .Width = 48, .IsReadOnly = True, .IsVisible = True, .IsSortable = True, .TextAlignment = Windows.TextAlignment.Right, .DataFormatString = "F2"})
        listOfFields.Add(New FieldInfo With {.Header = "Einheit", .FieldName = "Mengeneinheit", .Width = 46, .IsReadOnly = True, .IsVisible = True, .IsSortable = True})
        ' Uses the computed EHPreisKalkuliert rather than EHPreis, so the column shows a nonzero
        ' Festpreis in place of the unit price.
        listOfFields.Add(New FieldInfo With {.Header = "E-Preis", .FieldName = "EHPreisKalkuliert", .Width = 51, .IsReadOnly = True, .IsVisible = True, .IsSortable = True, .TextAlignment = Windows.TextAlignment.Right, .DataFormatString = "F2"})

        Return listOfFields
    End Function

End Class
End Namespace
