' Grid style selector that disables a row's cells when its ScanData action is "E" and enables them
' otherwise, building a new GridViewCell style on every call.
Imports System.Windows.Controls
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Public Class StyleSelectorEinAuslagern
    Inherits StyleSelector

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        Dim objStyle As Style = Nothing
        Try
            objStyle = New Style
            ' The helper assigns and returns the same value, so this replaces the untyped style
            ' with one targeting GridViewCell.
            objStyle = InlineAssignHelper(objStyle, New Style(GetType(GridViewCell)))

            If CType(item, DataObjects.ScanData).Aktion = "E" Then
                Dim objSetterE As Setter = New Setter(UIElement.IsEnabledProperty, False)
                objStyle.Setters.Add(objSetterE)
            Else
                Dim objSetterE As Setter = New Setter(UIElement.IsEnabledProperty, True)
                objStyle.Setters.Add(objSetterE)
            End If

            Return objStyle
        Catch ex As Exception
            ' This returns Nothing, for example when the item is not ScanData, so no style is
            ' applied.
            Exit Function
        End Try
    End Function

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
        target = value
        Return value
    End Function

End Class
