' Supplies one shared set of menu colours derived from a selected theme. Setting MenuColorTheme on
' the nested CodexMenuColors picks a palette in a Select Case and writes all sixteen colour fields
' directly. It then raises a change notification for the theme and for every colour property, so
' anything bound to those read-only properties refreshes in one pass. The outer class exposes a
' single lazily created instance through the shared Colors property, so every consumer reads and
' changes the same theme. A new instance starts on the Office palette.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Classes

Namespace Common.VB.Styles
    Partial Public Class CodexMenuStyle

        ''' <summary>
        ''' Holds the sixteen colour values for the menu style. From outside, the colours are
        ''' read-only and change only as a group when MenuColorTheme is assigned. Change
        ''' notification comes from PropertyChangedBase, whose OnPropertyChanged is called with the
        ''' names defined below.
        ''' </summary>
        Public Class CodexMenuColors
            Inherits PropertyChangedBase

            ''' <summary>
            ''' Names passed to OnPropertyChanged. Each must spell its property's name exactly,
            ''' because bindings match notifications by name; if a property is renamed and its
            ''' constant is not updated, it stops refreshing.
            ''' </summary>
            Private Const ArrowColorPropertyName As String = "ArrowColor"
            Private Const LineColorPropertyName As String = "LineColor"
            Private Const MenuColorThemePropertyName As String = "MenuColorTheme"
            Private Const MenuOpenedBackgroundColorPropertyName As String = "MenuOpenedBackgroundColor"
            Private Const MenuOpenedBorderColorPropertyName As String = "MenuOpenedBorderColor"
            Private Const MenuOpenedForegroundColorPropertyName As String = "MenuOpenedForegroundColor"
            Private Const ScrollButtonPressedColorPropertyName As String = "ScrollButtonPressedColor"
            Private Const SubMenuBackgroundColorPropertyName As String = "SubMenuBackgroundColor"
            Private Const SubMenuForegroundColorPropertyName As String = "SubMenuForegroundColor"
            Private Const SubMenuMouseOverBackgroundColorPropertyName As String = "SubMenuMouseOverBackgroundColor"
            Private Const SubMenuMouseOverBorderColorPropertyName As String = "SubMenuMouseOverBorderColor"
            Private Const SubMenuMouseOverForegroundColorPropertyName As String = "SubMenuMouseOverForegroundColor"
            Private Const TopLevelMenuBackgroundColorPropertyName As String = "TopLevelMenuBackgroundColor"
            Private Const TopLevelMenuForegroundColorPropertyName As String = "TopLevelMenuForegroundColor"
            Private Const TopLevelMenuMouseOverBackgroundColorPropertyName As String = "TopLevelMenuMouseOverBackgroundColor"
            Private Const TopLevelMenuMouseOverBorderColorPropertyName As String = "TopLevelMenuMouseOverBorderColor"
            Private Const TopLevelMenuMouseOverForegroundColorPropertyName As String = "TopLevelMenuMouseOverForegroundColor"

            ''' <summary>
            ''' Colour backing fields like this one are written only by the MenuColorTheme setter.
            ''' The getters raise nothing themselves, so bindings learn of a new colour only through
            ''' that setter's notification list.
            ''' </summary>
            Private _ArrowColor As Color
            Public ReadOnly Property ArrowColor As Color
                Get
                    Return Me._ArrowColor
                End Get

            End Property

            Private _LineColor As Color
            Public ReadOnly Property LineColor As Color
                Get
                    Return Me._LineColor
                End Get
            End Property

            Private _MenuColorTheme As EnumCodexMenuColorTheme
            ''' <summary>
            ''' The only member that changes colours: each assignment replaces the whole palette
            ''' rather than single entries. The setter does not compare with the previous theme, so
            ''' assigning the current theme again rewrites the same colours and still raises every
            ''' notification.
            ''' </summary>
            Public Property MenuColorTheme As EnumCodexMenuColorTheme
                Get
                    Return Me._MenuColorTheme
                End Get
                Set(ByVal value As EnumCodexMenuColorTheme)
                    ' The theme is stored before the palette is chosen, so even a value without a
                    ' matching case is kept and returned by the getter.
                    Me._MenuColorTheme = value
                    Select Case Me._MenuColorTheme
                        ' Two-colour palette built with FromRgb, which always yields alpha 255.
                        ' The top-level bar is red with white text, and on mouse-over it inverts
                        ' to a white background with red text and a red border. Submenus and the
                        ' opened menu follow the same inversion, while arrow, line and pressed
                        ' scroll button use white.
                        Case EnumCodexMenuColorTheme.Red
                            ' 1. Rot
                            Dim Value0 = Color.FromRgb(255, 255, 255) ' White
                            Dim Value1 = Color.FromRgb(227, 7, 19) ' Red
                            Me._ArrowColor = Value0
                            Me._LineColor = Value0
                            Me._MenuOpenedBackgroundColor = Value0
                            Me._MenuOpenedBorderColor = Value1
                            Me._MenuOpenedForegroundColor = Value1
                            Me._ScrollButtonPressedColor = Value0
                            Me._SubMenuBackgroundColor = Value1
                            Me._SubMenuForegroundColor = Value0
                            Me._SubMenuMouseOverBackgroundColor = Value0
                            Me._SubMenuMouseOverBorderColor = Value1
                            Me._SubMenuMouseOverForegroundColor = Value1
                            Me._TopLevelMenuBackgroundColor = Value1
                            Me._TopLevelMenuForegroundColor = Value0
                            Me._TopLevelMenuMouseOverBackgroundColor = Value0
                            Me._TopLevelMenuMouseOverBorderColor = Value1
                            Me._TopLevelMenuMouseOverForegroundColor = Value1
                        ' Four colours. The top-level bar is navy with white text, and on
                        ' mouse-over it turns red with a red border and white text. Submenus are
                        ' grey blue with white text and the same red hover, and the opened menu
                        ' and pressed scroll button are red. Its red (231,31,26) is not the same
                        ' value as the red in the Red theme (227,7,19).
                        Case EnumCodexMenuColorTheme.Blue
                            ' 2. Blau
                            Dim Value0 = Color.FromRgb(255, 255, 255) ' White
                            Dim Value1 = Color.FromRgb(231, 31, 26) ' Red
                            Dim Value2 = Color.FromRgb(23, 42, 82) ' Navy
                            Dim Value3 = Color.FromRgb(95, 109, 136) ' Grey blue
                            Me._ArrowColor = Value0
                            Me._LineColor = Value0
                            Me._MenuOpenedBackgroundColor = Value1
                            Me._MenuOpenedBorderColor = Value1
                            Me._MenuOpenedForegroundColor = Value0
                            Me._ScrollButtonPressedColor = Value1
                            Me._SubMenuBackgroundColor = Value3
                            Me._SubMenuForegroundColor = Value0
                            Me._SubMenuMouseOverBackgroundColor = Value1
                            Me._SubMenuMouseOverBorderColor = Value1
                            Me._SubMenuMouseOverForegroundColor = Value0
                            Me._TopLevelMenuBackgroundColor = Value2
                            Me._TopLevelMenuForegroundColor = Value0
                            Me._TopLevelMenuMouseOverBackgroundColor = Value1
                            Me._TopLevelMenuMouseOverBorderColor = Value1
                            Me._TopLevelMenuMouseOverForegroundColor = Value0
                        ' Four colours. The top-level bar and submenus are dark grey with
                        ' grey-white text. Top-level hover turns red with a red border, while
                        ' submenu hover and the opened menu switch to white with grey border and
                        ' grey text. The arrow is grey-white, the line is white and the pressed
                        ' scroll button is red.
                        Case EnumCodexMenuColorTheme.Online
                            ' 3. Online
                            Dim Value0 = Color.FromRgb(62, 61, 64) ' Grey
                            Dim Value1 = Color.FromRgb(232, 236, 239) ' Grey White
                            Dim Value2 = Color.FromRgb(231, 31, 26) ' Red
                            Dim Value3 = Color.FromRgb(255, 255, 255) ' White
                            Me._ArrowColor = Value1
                            Me._LineColor = Value3
                            Me._MenuOpenedBackgroundColor = Value3
                            Me._MenuOpenedBorderColor = Value0
                            Me._MenuOpenedForegroundColor = Value0
                            Me._ScrollButtonPressedColor = Value2
                            Me._SubMenuBackgroundColor = Value0
                            Me._SubMenuForegroundColor = Value1
                            Me._SubMenuMouseOverBackgroundColor = Value3
                            Me._SubMenuMouseOverBorderColor = Value0
                            Me._SubMenuMouseOverForegroundColor = Value0
                            Me._TopLevelMenuBackgroundColor = Value0
                            Me._TopLevelMenuForegroundColor = Value1
                            Me._TopLevelMenuMouseOverBackgroundColor = Value2
                            Me._TopLevelMenuMouseOverBorderColor = Value2
                            Me._TopLevelMenuMouseOverForegroundColor = Value1
                        ' Six colours, all opaque. The top-level bar is blue-grey-white and
                        ' submenus are white-grey, both with black text. Hover on either level,
                        ' and the opened menu, use the yellow-white background with a gold border
                        ' and black text. The line is grey, the arrow is black and the pressed
                        ' scroll button is gold.
                        Case EnumCodexMenuColorTheme.Classic
                            ' 4. Clasic
                            Dim Value0 = Color.FromRgb(0, 0, 0) ' Black
                            Dim Value1 = Color.FromRgb(160, 160, 160) ' Grey
                            Dim Value2 = Color.FromRgb(210, 213, 232) ' Blue Grey White
                            Dim Value3 = Color.FromRgb(250, 250, 250) ' White Grey
                            Dim Value4 = Color.FromRgb(255, 201, 43) ' Gold Yellow
                            Dim Value5 = Color.FromRgb(255, 251, 206) ' Yellow White
                            Me._ArrowColor = Value0
                            Me._LineColor = Value1
                            Me._MenuOpenedBackgroundColor = Value5
                            Me._MenuOpenedBorderColor = Value4
                            Me._MenuOpenedForegroundColor = Value0
                            Me._ScrollButtonPressedColor = Value4
                            Me._SubMenuBackgroundColor = Value3
                            Me._SubMenuForegroundColor = Value0
                            Me._SubMenuMouseOverBackgroundColor = Value5
                            Me._SubMenuMouseOverBorderColor = Value4
                            Me._SubMenuMouseOverForegroundColor = Value0
                            Me._TopLevelMenuBackgroundColor = Value2
                            Me._TopLevelMenuForegroundColor = Value0
                            Me._TopLevelMenuMouseOverBackgroundColor = Value5
                            Me._TopLevelMenuMouseOverBorderColor = Value4
                            Me._TopLevelMenuMouseOverForegroundColor = Value0
                        ' Colours here are #AARRGGBB strings; the leading FF makes each one fully
                        ' opaque, like the FromRgb values above. For example, #FF19478A parses to
                        ' R 25, G 71, B 138. ConvertFromString returns Object, which is converted
                        ' to Color on assignment. The top-level bar is light grey with dark grey
                        ' text, and hover uses #FF3E6DB6 for background and border with near-white
                        ' text.
                        Case EnumCodexMenuColorTheme.Office
                            ' 5. Office
                            Me._ArrowColor = ColorConverter.ConvertFromString("#FF444444")
                            Me._LineColor = ColorConverter.ConvertFromString("#FFABABAB")
                            Me._MenuOpenedBackgroundColor = ColorConverter.ConvertFromString("#FF19478A")
                            Me._MenuOpenedBorderColor = ColorConverter.ConvertFromString("#FF19478A")
                            Me._MenuOpenedForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")
                            Me._ScrollButtonPressedColor = ColorConverter.ConvertFromString("#FFAEAEAE")
                            Me._SubMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFFFFFF")
                            Me._SubMenuForegroundColor = ColorConverter.ConvertFromString("#FF444444")
                            Me._SubMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                            Me._SubMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                            Me._SubMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")
                            Me._TopLevelMenuBackgroundColor = ColorConverter.ConvertFromString("#FFF1F1F1")
                            Me._TopLevelMenuForegroundColor = ColorConverter.ConvertFromString("#FF444444")
                            Me._TopLevelMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                            Me._TopLevelMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                            Me._TopLevelMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")
                        ' Same #AARRGGBB form as the Office case. Several values repeat across
                        ' elements: for example, #FFFF00FF is used for the pressed scroll button,
                        ' the submenu hover border and the top-level background, and #FFFFFFFF for
                        ' the opened border and the submenu text.
                        Case EnumCodexMenuColorTheme.Bunt
                            ' 6. Bunt
                            Me._ArrowColor = ColorConverter.ConvertFromString("#FF0000FF")
                            Me._LineColor = ColorConverter.ConvertFromString("#FF00FF00")
                            Me._MenuOpenedBackgroundColor = ColorConverter.ConvertFromString("#FF00FFFF")
                            Me._MenuOpenedBorderColor = ColorConverter.ConvertFromString("#FFFFFFFF")
                            Me._MenuOpenedForegroundColor = ColorConverter.ConvertFromString("#FF808080")
                            Me._ScrollButtonPressedColor = ColorConverter.ConvertFromString("#FFFF00FF")
                            Me._SubMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFF0000")
                            Me._SubMenuForegroundColor = ColorConverter.ConvertFromString("#FFFFFFFF")
                            Me._SubMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF000000")
                            Me._SubMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FFFF00FF")
                            Me._SubMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFFFFF00")
                            Me._TopLevelMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFF00FF")
                            Me._TopLevelMenuForegroundColor = ColorConverter.ConvertFromString("#FF808000")
                            Me._TopLevelMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF804040")
                            Me._TopLevelMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF00FF00")
                            Me._TopLevelMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FF00FFFF")
                        ' For any other enum value a modal error box is shown. The colour fields
                        ' keep the previous palette, because nothing is written in this branch,
                        ' and the notifications below still fire.
                        Case Else
                            MessageBox.Show("Unbekanntes Farbschema: " & Me._MenuColorTheme.ToString, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    End Select
                    ' All colour fields are already written at this point, so any handler reacting
                    ' to the first notification can read the complete new palette. The order is
                    ' theme first, then each colour, seventeen calls in total.
                    OnPropertyChanged(MenuColorThemePropertyName)
                    OnPropertyChanged(ArrowColorPropertyName)
                    OnPropertyChanged(LineColorPropertyName)
                    OnPropertyChanged(MenuOpenedBackgroundColorPropertyName)
                    OnPropertyChanged(MenuOpenedBorderColorPropertyName)
                    OnPropertyChanged(MenuOpenedForegroundColorPropertyName)
                    OnPropertyChanged(ScrollButtonPressedColorPropertyName)
                    OnPropertyChanged(SubMenuBackgroundColorPropertyName)
                    OnPropertyChanged(SubMenuForegroundColorPropertyName)
                    OnPropertyChanged(SubMenuMouseOverBackgroundColorPropertyName)
                    OnPropertyChanged(SubMenuMouseOverBorderColorPropertyName)
                    OnPropertyChanged(SubMenuMouseOverForegroundColorPropertyName)
                    OnPropertyChanged(TopLevelMenuBackgroundColorPropertyName)
                    OnPropertyChanged(TopLevelMenuForegroundColorPropertyName)
                    OnPropertyChanged(TopLevelMenuMouseOverBackgroundColorPropertyName)
                    OnPropertyChanged(TopLevelMenuMouseOverBorderColorPropertyName)
                    OnPropertyChanged(TopLevelMenuMouseOverForegroundColorPropertyName)
                End Set
            End Property

            Private _MenuOpenedBackgroundColor As Color
            Public ReadOnly Property MenuOpenedBackgroundColor As Color
                Get
                    Return Me._MenuOpenedBackgroundColor
                End Get

            End Property

            Private _MenuOpenedBorderColor As Color
            Public ReadOnly Property MenuOpenedBorderColor As Color
                Get
                    Return Me._MenuOpenedBorderColor
                End Get
            End Property

            Private _MenuOpenedForegroundColor As Color
            Public ReadOnly Property MenuOpenedForegroundColor As Color
                Get
                    Return Me._MenuOpenedForegroundColor
                End Get
            End Property

            Private _ScrollButtonPressedColor As Color
            Public ReadOnly Property ScrollButtonPressedColor As Color
                Get
                    Return Me._ScrollButtonPressedColor
                End Get
            End Property

            Private _SubMenuBackgroundColor As Color
            Public ReadOnly Property SubMenuBackgroundColor As Color
                Get
                    Return Me._SubMenuBackgroundColor
                End Get
            End Property

            Private _SubMenuForegroundColor As Color
            Public ReadOnly Property SubMenuForegroundColor As Color
                Get
                    Return Me._SubMenuForegroundColor
                End Get
            End Property

            Private _SubMenuMouseOverBackgroundColor As Color
            Public ReadOnly Property SubMenuMouseOverBackgroundColor As Color
                Get
                    Return Me._SubMenuMouseOverBackgroundColor
                End Get
            End Property

            Private _SubMenuMouseOverBorderColor As Color
            Public ReadOnly Property SubMenuMouseOverBorderColor As Color
                Get
                    Return Me._SubMenuMouseOverBorderColor
                End Get
            End Property

            Private _SubMenuMouseOverForegroundColor As Color
            Public ReadOnly Property SubMenuMouseOverForegroundColor As Color
                Get
                    Return Me._SubMenuMouseOverForegroundColor
                End Get
            End Property

            Private _TopLevelMenuBackgroundColor As Color
            Public ReadOnly Property TopLevelMenuBackgroundColor As Color
                Get
                    Return Me._TopLevelMenuBackgroundColor
                End Get
            End Property

            Private _TopLevelMenuForegroundColor As Color
            Public ReadOnly Property TopLevelMenuForegroundColor As Color
                Get
                    Return Me._TopLevelMenuForegroundColor
                End Get
            End Property

            Private _TopLevelMenuMouseOverBackgroundColor As Color
            Public ReadOnly Property TopLevelMenuMouseOverBackgroundColor As Color
                Get
                    Return Me._TopLevelMenuMouseOverBackgroundColor
                End Get
            End Property

            Private _TopLevelMenuMouseOverBorderColor As Color
            Public ReadOnly Property TopLevelMenuMouseOverBorderColor As Color
                Get
                    Return Me._TopLevelMenuMouseOverBorderColor
                End Get
            End Property

            Private _TopLevelMenuMouseOverForegroundColor As Color
            Public ReadOnly Property TopLevelMenuMouseOverForegroundColor As Color
                Get
                    Return Me._TopLevelMenuMouseOverForegroundColor
                End Get
            End Property

            ''' <summary>
            ''' Assigning through the property rather than the field runs the Office case. A new
            ''' instance therefore never exposes the default Color value, which is all-zero and thus
            ''' transparent black. Notifications raised here have no listeners yet.
            ''' </summary>
            Public Sub New()
                Me.MenuColorTheme = EnumCodexMenuColorTheme.Office
            End Sub

        End Class

        ''' <summary>
        ''' Backing field for the single shared instance; it stays Nothing until Colors is first
        ''' read.
        ''' </summary>
        Private Shared _Colors As CodexMenuColors
        ''' <summary>
        ''' Creates the instance on first read and returns that same object on every later read. All
        ''' callers therefore share one CodexMenuColors, and a theme set through it reaches every
        ''' consumer bound to it.
        ''' </summary>
        Public Shared ReadOnly Property Colors As CodexMenuColors
            Get
                If IsNothing(_Colors) Then
                    _Colors = New CodexMenuColors
                End If
                Return _Colors
            End Get
        End Property

    End Class
End Namespace
