' Picks a GridView cell style from the row item: a Gerät whose Lager flag is True gets a light
' green background, any other a salmon one, with a fresh Style built on each call.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs

Namespace Classes
Public Class StyleSelectorLager
    Inherits StyleSelector

    Public Overloads Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
        Try
            Dim newStyle As New Style()
            ' InlineAssignHelper only assigns and returns, so the plain Style from the line above
            ' is replaced by one targeting GridViewCell.
            newStyle = InlineAssignHelper(newStyle, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

            ' DirectCast throws for any item that is not a Gerät; the catch shows the error and
            ' the function then returns Nothing.
            If DirectCast(item, DataObjects.Gerät).Lager Then
                newStyle.Setters.Add(New Setter(Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightGreen)))
            Else
                newStyle.Setters.Add(New Setter(Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Salmon)))
            End If

            SelectStyle = newStyle

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

End Class
End Namespace
