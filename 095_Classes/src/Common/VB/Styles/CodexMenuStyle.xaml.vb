' Holds one shared set of WPF menu colors that a theme choice fills in as a whole. The outer class
' creates a single CodexMenuColors instance on first use and hands it out through Colors, so every
' reader of Colors gets the same object. Setting MenuColorTheme picks one of the named palettes,
' writes all sixteen color fields, then raises PropertyChanged for the theme and for each color so
' bound elements refresh together. The color properties are read-only, so the theme setter is the
' only way to change them, and the constructor starts every instance on the Office palette.
Imports Classes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Classes

Namespace Global.Common.VB.Styles
''' <summary>
''' Only a holder for the shared palette; apart from Colors and its backing field it has no members
''' of its own.
''' </summary>
Public Class CodexMenuStyle

    ' Singleton
    Public Shared ReadOnly Property Colors As CodexMenuColors
        Get
            If IsNothing(_Colors) Then
                ' Creation runs the CodexMenuColors constructor, so even the first reader already
                ' gets the full Office palette rather than unset colors.
                _Colors = New CodexMenuColors
            End If
            Return _Colors
        End Get
    End Property

    ''' <summary>
    ''' Backing field for Colors; it stays Nothing until Colors is first read.
    ''' </summary>
    Private Shared _Colors As CodexMenuColors

    ''' <summary>
    ''' Observable palette object: it raises change notifications through OnPropertyChanged, which
    ''' the theme setter calls by name for the theme and every color.
    ''' </summary>
    Public Class CodexMenuColors
        Inherits PropertyChangedBase

#Region "Public Properties"
        ''' <summary>
        ''' These strings are the names passed to OnPropertyChanged. Each must equal its property
        ''' name exactly, or bindings to that property never hear of a theme change. Adding a color
        ''' means a new field, property, constant and notification line after the Select Case.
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
        ''' ArrowColor and LineColor, like every color property below, only return their fields and
        ''' raise nothing themselves; their notifications come from the MenuColorTheme setter.
        ''' </summary>
        Public ReadOnly Property ArrowColor As Color
            Get
                Return _ArrowColor
            End Get
        End Property
        Public ReadOnly Property LineColor As Color
            Get
                Return _LineColor
            End Get
        End Property

        ''' <summary>
        ''' The setter has no same-value check, so assigning the current theme again rewrites all
        ''' colors and raises all seventeen notifications, which also refreshes any bindings.
        ''' </summary>
        Public Property MenuColorTheme As EnumCodexMenuColorTheme
            Get
                Return _MenuColorTheme
            End Get
            Set(value As EnumCodexMenuColorTheme)
                ' The theme is stored before the Select Case, so even a value that falls into Case
                ' Else becomes the current MenuColorTheme.
                _MenuColorTheme = value

                ' Every named case assigns all sixteen color fields; a new case that skipped one
                ' would leave that color at whatever the previous theme had set.
                Select Case _MenuColorTheme

                    Case EnumCodexMenuColorTheme.Red
                        ' Color.FromRgb sets alpha to 255, so these palettes are fully opaque; the
                        ' local names only label the RGB triples and live inside this case.
                        Dim White As Color = Color.FromRgb(255, 255, 255)
                        Dim Red As Color = Color.FromRgb(227, 7, 19)

                        _ArrowColor = White
                        _LineColor = White

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = White
                        ' Opened and mouse-over states invert the bar: a White background with Red
                        ' border and text, against the Red bar with White text.
                        _MenuOpenedBorderColor = Red
                        _MenuOpenedForegroundColor = Red

                        _ScrollButtonPressedColor = White

                        _SubMenuBackgroundColor = Red
                        _SubMenuForegroundColor = White

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = White
                        _SubMenuMouseOverBorderColor = Red
                        _SubMenuMouseOverForegroundColor = Red

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = Red
                        _TopLevelMenuForegroundColor = White

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = White
                        _TopLevelMenuMouseOverBorderColor = Red
                        _TopLevelMenuMouseOverForegroundColor = Red


                    ' All hover, opened and pressed states share HighlightRed, with White text on
                    ' the background states, while the top bar uses NightBlue and the submenus
                    ' MoodyBlue.
                    Case EnumCodexMenuColorTheme.Blue
                        Dim White As Color = Color.FromRgb(255, 255, 255)
                        Dim HighlightRed As Color = Color.FromRgb(231, 31, 26)
                        Dim NightBlue As Color = Color.FromRgb(23, 42, 82)
                        Dim MoodyBlue As Color = Color.FromRgb(95, 109, 136)

                        _ArrowColor = White
                        _LineColor = White

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = HighlightRed
                        _MenuOpenedBorderColor = HighlightRed
                        _MenuOpenedForegroundColor = White

                        _ScrollButtonPressedColor = HighlightRed

                        _SubMenuBackgroundColor = MoodyBlue
                        _SubMenuForegroundColor = White

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = HighlightRed
                        _SubMenuMouseOverBorderColor = HighlightRed
                        _SubMenuMouseOverForegroundColor = White

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = NightBlue
                        _TopLevelMenuForegroundColor = White

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = HighlightRed
                        _TopLevelMenuMouseOverBorderColor = HighlightRed
                        _TopLevelMenuMouseOverForegroundColor = White


                    ' Arrows and bar or submenu text use OuterSpace while the line stays White;
                    ' the opened item and submenu hover use White with Lead, and top-level hover
                    ' uses HighlightRed.
                    Case EnumCodexMenuColorTheme.Online
                        Dim Lead As Color = Color.FromRgb(62, 61, 64)
                        Dim OuterSpace As Color = Color.FromRgb(232, 236, 239)
                        Dim HighlightRed As Color = Color.FromRgb(231, 31, 26)
                        Dim White As Color = Color.FromRgb(255, 255, 255)

                        _ArrowColor = OuterSpace
                        _LineColor = White

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = White
                        _MenuOpenedBorderColor = Lead
                        _MenuOpenedForegroundColor = Lead

                        _ScrollButtonPressedColor = HighlightRed

                        _SubMenuBackgroundColor = Lead
                        _SubMenuForegroundColor = OuterSpace

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = White
                        _SubMenuMouseOverBorderColor = Lead
                        _SubMenuMouseOverForegroundColor = Lead

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = Lead
                        _TopLevelMenuForegroundColor = OuterSpace

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = HighlightRed
                        _TopLevelMenuMouseOverBorderColor = HighlightRed
                        _TopLevelMenuMouseOverForegroundColor = OuterSpace


                    ' Highlight marks the borders and the pressed scroll button, HighlightLight
                    ' fills the opened and hover backgrounds, and all text uses BackgroundBlack.
                    Case EnumCodexMenuColorTheme.Classic
                        Dim BackgroundBlack As Color = Color.FromRgb(0, 0, 0)
                        Dim FlakeGray As Color = Color.FromRgb(160, 160, 160)
                        Dim FoamBlue As Color = Color.FromRgb(210, 213, 232)
                        Dim BackgroundWhite As Color = Color.FromRgb(250, 250, 250)
                        Dim Highlight As Color = Color.FromRgb(255, 201, 43)
                        Dim HighlightLight As Color = Color.FromRgb(255, 251, 206)

                        _ArrowColor = BackgroundBlack
                        _LineColor = FlakeGray

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = HighlightLight
                        _MenuOpenedBorderColor = Highlight
                        _MenuOpenedForegroundColor = BackgroundBlack

                        _ScrollButtonPressedColor = Highlight

                        _SubMenuBackgroundColor = BackgroundWhite
                        _SubMenuForegroundColor = BackgroundBlack

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = HighlightLight
                        _SubMenuMouseOverBorderColor = Highlight
                        _SubMenuMouseOverForegroundColor = BackgroundBlack

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = FoamBlue
                        _TopLevelMenuForegroundColor = BackgroundBlack

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = HighlightLight
                        _TopLevelMenuMouseOverBorderColor = Highlight
                        _TopLevelMenuMouseOverForegroundColor = BackgroundBlack

                    ' Colors are parsed from #AARRGGBB hex strings.
                    ' ColorConverter.ConvertFromString returns Object, which is converted to Color
                    ' on assignment, so a malformed string would throw inside this setter.
                    Case EnumCodexMenuColorTheme.Office

                        _ArrowColor = ColorConverter.ConvertFromString("#FF444444")
                        _LineColor = ColorConverter.ConvertFromString("#FFABABAB")

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = ColorConverter.ConvertFromString("#FF19478A")
                        _MenuOpenedBorderColor = ColorConverter.ConvertFromString("#FF19478A")
                        _MenuOpenedForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")

                        _ScrollButtonPressedColor = ColorConverter.ConvertFromString("#FFAEAEAE")

                        _SubMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFFFFFF")
                        _SubMenuForegroundColor = ColorConverter.ConvertFromString("#FF444444")

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                        _SubMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                        _SubMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = ColorConverter.ConvertFromString("#FFF1F1F1")
                        _TopLevelMenuForegroundColor = ColorConverter.ConvertFromString("#FF444444")

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                        _TopLevelMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF3E6DB6")
                        _TopLevelMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFF9F9F9")

                    ' Same hex form as Office; each leading FF is the alpha byte, so these colors
                    ' are opaque too.
                    Case EnumCodexMenuColorTheme.Bunt

                        _ArrowColor = ColorConverter.ConvertFromString("#FF0000FF")
                        _LineColor = ColorConverter.ConvertFromString("#FF00FF00")

                        ' MenuOpened
                        _MenuOpenedBackgroundColor = ColorConverter.ConvertFromString("#FF00FFFF")
                        _MenuOpenedBorderColor = ColorConverter.ConvertFromString("#FFFFFFFF")
                        _MenuOpenedForegroundColor = ColorConverter.ConvertFromString("#FF808080")

                        _ScrollButtonPressedColor = ColorConverter.ConvertFromString("#FFFF00FF")

                        _SubMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFF0000")
                        _SubMenuForegroundColor = ColorConverter.ConvertFromString("#FFFFFFFF")

                        ' SubMenuMouseOver
                        _SubMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF000000")
                        _SubMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FFFF00FF")
                        _SubMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FFFFFF00")

                        ' TopLevelMenu
                        _TopLevelMenuBackgroundColor = ColorConverter.ConvertFromString("#FFFF00FF")
                        _TopLevelMenuForegroundColor = ColorConverter.ConvertFromString("#FF808000")

                        ' TopLevelMenuMouseOver
                        _TopLevelMenuMouseOverBackgroundColor = ColorConverter.ConvertFromString("#FF804040")
                        _TopLevelMenuMouseOverBorderColor = ColorConverter.ConvertFromString("#FF00FF00")
                        _TopLevelMenuMouseOverForegroundColor = ColorConverter.ConvertFromString("#FF00FFFF")

                    ' Reached only for an enum value without a case here. A modal error box names
                    ' the value, the color fields keep the previous theme's values, and the
                    ' notifications below still fire.
                    Case Else
                        MessageBox.Show("Unbekanntes Farbschema: " & _MenuColorTheme.ToString, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

                End Select

                ' Raised after all fields are written, so a handler reading any color sees the
                ' complete new palette rather than a mix. The theme name goes first, then the
                ' sixteen colors.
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

        ''' <summary>
        ''' These fields are written only by the MenuColorTheme setter; nothing else in the class
        ''' assigns them.
        ''' </summary>
        Private _ArrowColor As Color
        Private _LineColor As Color
        Private _MenuColorTheme As EnumCodexMenuColorTheme
        Private _MenuOpenedBackgroundColor As Color
        Private _MenuOpenedBorderColor As Color
        Private _MenuOpenedForegroundColor As Color
        Private _ScrollButtonPressedColor As Color
        Private _SubMenuBackgroundColor As Color
        Private _SubMenuForegroundColor As Color
        Private _SubMenuMouseOverBackgroundColor As Color
        Private _SubMenuMouseOverBorderColor As Color
        Private _SubMenuMouseOverForegroundColor As Color
        Private _TopLevelMenuBackgroundColor As Color
        Private _TopLevelMenuForegroundColor As Color
        Private _TopLevelMenuMouseOverBackgroundColor As Color
        Private _TopLevelMenuMouseOverBorderColor As Color
        Private _TopLevelMenuMouseOverForegroundColor As Color

        Public ReadOnly Property MenuOpenedBackgroundColor As Color
            Get
                Return _MenuOpenedBackgroundColor
            End Get
        End Property
        Public ReadOnly Property MenuOpenedBorderColor As Color
            Get
                Return _MenuOpenedBorderColor
            End Get
        End Property
        Public ReadOnly Property MenuOpenedForegroundColor As Color
            Get
                Return _MenuOpenedForegroundColor
            End Get
        End Property
        Public ReadOnly Property ScrollButtonPressedColor As Color
            Get
                Return _ScrollButtonPressedColor
            End Get
        End Property
        Public ReadOnly Property SubMenuBackgroundColor As Color
            Get
                Return _SubMenuBackgroundColor
            End Get
        End Property
        Public ReadOnly Property SubMenuForegroundColor As Color
            Get
                Return _SubMenuForegroundColor
            End Get
        End Property
        Public ReadOnly Property SubMenuMouseOverBackgroundColor As Color
            Get
                Return _SubMenuMouseOverBackgroundColor
            End Get
        End Property
        Public ReadOnly Property SubMenuMouseOverBorderColor As Color
            Get
                Return _SubMenuMouseOverBorderColor
            End Get
        End Property
        Public ReadOnly Property SubMenuMouseOverForegroundColor As Color
            Get
                Return _SubMenuMouseOverForegroundColor
            End Get
        End Property
        Public ReadOnly Property TopLevelMenuBackgroundColor As Color
            Get
                Return _TopLevelMenuBackgroundColor
            End Get
        End Property
        Public ReadOnly Property TopLevelMenuForegroundColor As Color
            Get
                Return _TopLevelMenuForegroundColor
            End Get
        End Property
        Public ReadOnly Property TopLevelMenuMouseOverBackgroundColor As Color
            Get
                Return _TopLevelMenuMouseOverBackgroundColor
            End Get
        End Property
        Public ReadOnly Property TopLevelMenuMouseOverBorderColor As Color
            Get
                Return _TopLevelMenuMouseOverBorderColor
            End Get
        End Property
        Public ReadOnly Property TopLevelMenuMouseOverForegroundColor As Color
            Get
                Return _TopLevelMenuMouseOverForegroundColor
            End Get
        End Property

#End Region


#Region "Constructor"
        ''' <summary>
        ''' Goes through the property rather than the field, so the Office palette is applied and
        ''' all sixteen colors are set before the constructor returns.
        ''' </summary>
        Public Sub New()
            MenuColorTheme = EnumCodexMenuColorTheme.Office
        End Sub
#End Region

    End Class

End Class
End Namespace
