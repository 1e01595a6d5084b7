' Builds a WPF menu tree in code and lets the host address any item by its Name. Top-level
' controls live in MenuItems, which CodexMenu's Menu shows, and submenus live in each MenuItem's
' Items. Every lookup walks the whole tree depth-first through AllMenuItems, so a parent must be
' added before its children, and names are matched across all levels. Only the two top-level
' colour properties and Orientation raise PropertyChanged. The distance properties are read once,
' at the moment a top-level item is added.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Classes

Namespace ViewModels

    ''' <summary>
    ''' The menu shown by Views.CodexMenu: its items (WPF menu items and separators, found by their Name), colours
    ''' and layout, as the ActiveX wrapper sets them. An unknown item name throws (the wrapper logs it).
    ''' </summary>
    Public Class CodexMenuViewModel
        Inherits PropertyChangedBase

        ''' <summary>
        ''' An ObservableCollection, so a Menu that uses it as ItemsSource picks up each Add and
        ''' Clear without rebinding.
        ''' </summary>
        Public ReadOnly Property MenuItems As New ObservableCollection(Of Control)

        Public Property ArrowColorString As String
        Public Property ClickToOpen As Boolean
        Public Property LineColorString As String
        Public Property MenuOpenedBackgroundColorString As String
        Public Property MenuOpenedBorderColorString As String
        Public Property MenuOpenedForegroundColorString As String
        Public Property ScrollButtonPressedColorString As String
        Public Property SubMenuBackgroundColorString As String
        Public Property SubMenuForegroundColorString As String
        Public Property SubMenuMouseOverBackgroundColorString As String
        Public Property SubMenuMouseOverBorderColorString As String
        Public Property SubMenuMouseOverForegroundColorString As String
        ''' <summary>
        ''' Read by AddTopLevelMenuItem when an item is added, so a later change affects only items
        ''' added afterwards.
        ''' </summary>
        Public Property TopLevelMenuItemDistanceHorz As Double
        Public Property TopLevelMenuItemDistanceVert As Double
        Public Property TopLevelMenuMouseOverBackgroundColorString As String
        Public Property TopLevelMenuMouseOverBorderColorString As String
        Public Property TopLevelMenuMouseOverForegroundColorString As String

        Private _TopLevelMenuBackgroundColorString As String
        Public Property TopLevelMenuBackgroundColorString As String
            Get
                Return _TopLevelMenuBackgroundColorString
            End Get
            Set(value As String)
                _TopLevelMenuBackgroundColorString = value
                OnPropertyChanged(NameOf(TopLevelMenuBackgroundColorString))
            End Set
        End Property

        Private _TopLevelMenuForegroundColorString As String
        Public Property TopLevelMenuForegroundColorString As String
            Get
                Return _TopLevelMenuForegroundColorString
            End Get
            Set(value As String)
                _TopLevelMenuForegroundColorString = value
                OnPropertyChanged(NameOf(TopLevelMenuForegroundColorString))
            End Set
        End Property

        Private _Orientation As System.Windows.Controls.Orientation = System.Windows.Controls.Orientation.Horizontal
        Public Property Orientation As System.Windows.Controls.Orientation
            Get
                Return _Orientation
            End Get
            Set(value As System.Windows.Controls.Orientation)
                _Orientation = value
                OnPropertyChanged(NameOf(Orientation))
            End Set
        End Property

        Public Sub AddTopLevelMenuItem(pstrMenuItemName As String, pstrHeader As String, pbolIsCheckable As Boolean, pintCheckableItemGroup As Integer)
            ' Top-level items get no shortcut text.
            Dim item = NewMenuItem(pstrMenuItemName, pstrHeader, pbolIsCheckable, "", pintCheckableItemGroup)
            ' The distances become the right and bottom margin. For example, Horz 8 and Vert 0
            ' give Thickness(0, 0, 8, 0), which leaves a gap of 8 after each item in a horizontal
            ' bar.
            item.Margin = New Thickness(0, 0, TopLevelMenuItemDistanceHorz, TopLevelMenuItemDistanceVert)
            MenuItems.Add(item)
        End Sub

        Public Sub AddTopLevelSeparator(pstrSeparatorName As String)
            MenuItems.Add(New Separator With {.Name = pstrSeparatorName})
        End Sub

        Public Sub AddTopLevelSpacing()
            ' Hidden, not Collapsed, keeps the separator's space without drawing it, which leaves
            ' an empty gap. It has no Name and cannot be addressed later.
            MenuItems.Add(New Separator With {.Visibility = Visibility.Hidden})
        End Sub

        Public Sub AddSubMenuItem(pstrParentMenuItemName As String, pstrMenuItemName As String, pstrHeader As String, pbolIsCheckable As Boolean, pstrShortcutKeyText As String, pintCheckableItemGroup As Integer)
            ' The parent may sit at any depth. If no MenuItem carries that name, FindMenuItem
            ' throws and nothing is added.
            FindMenuItem(pstrParentMenuItemName).Items.Add(NewMenuItem(pstrMenuItemName, pstrHeader, pbolIsCheckable, pstrShortcutKeyText, pintCheckableItemGroup))
        End Sub

        Public Sub AddSubMenuSeparator(pstrParentMenuItemName As String, pstrSeparatorName As String)
            FindMenuItem(pstrParentMenuItemName).Items.Add(New Separator With {.Name = pstrSeparatorName})
        End Sub

        Public Sub ClearMenuItems()
            ' Drops the whole tree, submenus included.
            MenuItems.Clear()
        End Sub

        Public Sub ClearSubMenuItems(pstrParentMenuItemName As String)
            FindMenuItem(pstrParentMenuItemName).Items.Clear()
        End Sub

        Public Function GetMenuItemHeader(pstrMenuItemName As String) As String
            ' Header is only ever set from strings here, so CStr returns it unchanged.
            Return CStr(FindMenuItem(pstrMenuItemName).Header)
        End Function

        Public Function GetMenuItemIsChecked(pstrMenuItemName As String) As Boolean
            Return FindMenuItem(pstrMenuItemName).IsChecked
        End Function

        Public Function GetMenuItemIsEnabled(pstrMenuItemName As String) As Boolean
            Return FindMenuItem(pstrMenuItemName).IsEnabled
        End Function

        Public Function GetMenuItemIsVisible(pstrMenuItemName As String) As Boolean
            ' Only Visible counts. SetMenuItemIsVisible hides an item with Collapsed, so a hidden
            ' item also gives up its space.
            Return FindMenuItem(pstrMenuItemName).Visibility = Visibility.Visible
        End Function

        Public Sub SetMenuItemHeader(pstrMenuItemName As String, pstrHeader As String)
            FindMenuItem(pstrMenuItemName).Header = pstrHeader
        End Sub

        Public Sub SetMenuItemIsChecked(pstrMenuItemName As String, pbolIsChecked As Boolean)
            FindMenuItem(pstrMenuItemName).IsChecked = pbolIsChecked
        End Sub

        Public Sub SetMenuItemIsEnabled(pstrMenuItemName As String, pbolIsEnabled As Boolean)
            FindMenuItem(pstrMenuItemName).IsEnabled = pbolIsEnabled
        End Sub

        Public Sub SetMenuItemIsVisible(pstrMenuItemName As String, pbolIsVisible As Boolean)
            FindMenuItem(pstrMenuItemName).Visibility = If(pbolIsVisible, Visibility.Visible, Visibility.Collapsed)
        End Sub

        ''' <summary>
        ''' A checkable item of a group (above 0) is one of a choice: checking it unchecks the others of its group.
        ''' </summary>
        Private Function NewMenuItem(pstrMenuItemName As String, pstrHeader As String, pbolIsCheckable As Boolean, pstrShortcutKeyText As String, pintCheckableItemGroup As Integer) As MenuItem
            ' Tag keeps the group number that the Checked handlers of the other items compare
            ' against.
            Dim item As New MenuItem With {.Name = pstrMenuItemName, .Header = pstrHeader, .IsCheckable = pbolIsCheckable,
                                           .InputGestureText = pstrShortcutKeyText, .Tag = pintCheckableItemGroup}
            ' Runs whenever IsChecked turns True, whether by a click or by SetMenuItemIsChecked,
            ' and does nothing for group 0 or below. Otherwise it searches the whole tree, so
            ' members of one group may sit in different submenus. For example, with A, B and C in
            ' group 2, checking B sets A and C to False. Setting False raises Unchecked, not
            ' Checked, so the loop does not recurse.
            AddHandler item.Checked, Sub()
                                         If pintCheckableItemGroup <= 0 Then Return
                                         For Each other In AllMenuItems(MenuItems).Where(Function(m) m IsNot item AndAlso CInt(m.Tag) = pintCheckableItemGroup)
                                             other.IsChecked = False
                                         Next
                                     End Sub
            Return item
        End Function

        Private Function FindMenuItem(pstrMenuItemName As String) As MenuItem
            ' First throws InvalidOperationException when no item matches. With duplicate names,
            ' the first in depth-first order wins: a parent comes before its children, and earlier
            ' siblings come before later ones.
            Return AllMenuItems(MenuItems).First(Function(m) m.Name = pstrMenuItemName)
        End Function

        Private Iterator Function AllMenuItems(items As IEnumerable) As IEnumerable(Of MenuItem)
            ' OfType skips separators and other controls, so they can never be found by name.
            For Each item In items.OfType(Of MenuItem)()
                Yield item
                ' Each item is yielded directly after its parent, to any depth of nesting.
                For Each subItem In AllMenuItems(item.Items)
                    Yield subItem
                Next
            Next
        End Function

    End Class

End Namespace
