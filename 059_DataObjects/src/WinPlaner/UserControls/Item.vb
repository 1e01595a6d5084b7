' Plain data holder for one displayed entry, with a caption, a start time and duration, fill and
' border brushes, tooltip text, a group, and two ordering indexes.
Imports System.Windows.Media

Namespace WinPlaner.UserControls
    Public Class Item
        Public Property Beschriftung As String
        Public Property DatumVon As DateTime
        Public Property Dauer As TimeSpan
        Public Property Hintergrund As Brush
        Public Property Rahmen As Brush
        Public Property ToolTipText As String
        Public Property Gruppe As String
        Public Property ZIndex As Integer
        Public Property PrintIndex As Integer
    End Class
End Namespace
