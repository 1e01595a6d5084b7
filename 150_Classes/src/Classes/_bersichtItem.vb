' Plain data holder for one displayed item: label, start, duration, brushes, tooltip, group,
' z-order and print order.
Imports System.Windows.Media

Namespace Classes

Public Class ÜbersichtItem

    Property Beschriftung As String
    Property DatumVon As Date
    Property Dauer As TimeSpan
    Property Hintergrund As Brush
    Property Rahmen As Brush
    Property ToolTipText As String
    Property Gruppe As String
    Property ZIndex As Integer
    Property PrintIndex As Integer


End Class

End Namespace
