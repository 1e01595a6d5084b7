' Shows the items of its own CodexMenuViewModel in a WPF Menu built in code, with background,
' foreground and panel orientation bound to that VM. Every routed item click becomes a
' MenuItemClick event for the host.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Views

    ''' <summary>
    ''' The WPF menu bar of the CodexMenu ActiveX control: shows the items of its VM and reports each click of an item
    ''' by MenuItemClick.
    ''' </summary>
    Public Class CodexMenu
        Inherits UserControl

        Public ReadOnly Property VM As New ViewModels.CodexMenuViewModel

        Public Event MenuItemClick As EventHandler(Of Events.CodexMenuItemClickEventArgs)

        Public Sub New()
            Dim menu As New Menu With {.ItemsSource = VM.MenuItems, .DataContext = VM}
            ' The VM holds colour strings, which WPF converts to brushes when the binding applies
            ' them.
            menu.SetBinding(BackgroundProperty, NameOf(VM.TopLevelMenuBackgroundColorString))
            menu.SetBinding(ForegroundProperty, NameOf(VM.TopLevelMenuForegroundColorString))
            Dim panel As New FrameworkElementFactory(GetType(StackPanel))
            ' The items panel is a StackPanel whose Orientation follows VM.Orientation, so a
            ' change there re-lays out the bar.
            panel.SetBinding(StackPanel.OrientationProperty, New Binding(NameOf(VM.Orientation)))
            menu.ItemsPanel = New ItemsPanelTemplate(panel)
            ' One handler on the Menu catches Click as it bubbles up from items at any depth.
            ' OriginalSource is the item that was clicked.
            menu.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler(AddressOf Evt_MenuItem_Click))
            Content = menu
        End Sub

        Private Sub Evt_MenuItem_Click(sender As Object, e As RoutedEventArgs)
            Dim item = TryCast(e.OriginalSource, MenuItem)
            If item IsNot Nothing Then RaiseEvent MenuItemClick(Me, New Events.CodexMenuItemClickEventArgs(item))
        End Sub

    End Class

End Namespace
