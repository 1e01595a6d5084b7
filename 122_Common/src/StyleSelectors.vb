' Chooses a background colour for each Telerik grid cell from the row's data object and builds a
' new GridViewCell style on every call. The time-value selector ranks an error above a warning or
' time hint, and those above no hint at all. The dummy selector copies the colour stored on the
' location item. Both return Nothing when the item is not of the expected type, and then no style
' is applied.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Telerik.Windows.Controls.GridView

Public Class StyleSelectorZeitwerte
    Inherits StyleSelector
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
        Try
            Dim Style As Style = New Style()
            Dim FehlerBackground As Brush = New SolidColorBrush(System.Windows.Media.Colors.Red)
            Dim WarnungBackground As Brush = New SolidColorBrush(System.Windows.Media.Colors.Salmon)
            Dim TransparentBackground As Brush = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
            ' InlineAssignHelper only assigns and returns, so the Style created two lines earlier
            ' is replaced by one that targets GridViewCell.
            Style = InlineAssignHelper(Style, New System.Windows.Style(GetType(GridViewCell)))
            Dim data As ViewModels.ZeitwertViewModel = item

            ' An error text wins even when warnings are also set. For example, Hinweis_Fehler "x"
            ' together with Hinweis_Warnung "y" gives red, while a row with only Hinweis_Zeit set
            ' gives salmon.
            If Not String.IsNullOrEmpty(data.Hinweis_Fehler) Then
                Style.Setters.Add(New System.Windows.Setter(Control.BackgroundProperty, FehlerBackground))
            Else
                If Not String.IsNullOrEmpty(data.Hinweis_Warnung) Or Not String.IsNullOrEmpty(data.Hinweis_Zeit) Then
                    Style.Setters.Add(New System.Windows.Setter(Control.BackgroundProperty, WarnungBackground))
                Else
                    Style.Setters.Add(New System.Windows.Setter(Control.BackgroundProperty, TransparentBackground))
                End If
            End If
            Return Style
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class

Public Class StyleSelectorDummies
    Inherits StyleSelector

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
        Try
            Dim Style As Style = New Style()

            Style = InlineAssignHelper(Style, New System.Windows.Style(GetType(GridViewCell)))
            ' An item that is not a GPSLocation throws on this cast, and the catch then returns
            ' Nothing.
            Dim gpa As DataObjects.GPSLocation = item

            Style.Setters.Add(New System.Windows.Setter(Control.BackgroundProperty, New SolidColorBrush(gpa.Color)))

            Return Style
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
