' Holds the code-behind of a WPF resource dictionary for menu styles, together with the set of
' colours it uses. The Colors property creates one shared CodexMenuColors object on first access
' and reuses it after that, so changing its theme affects everything that reads Colors. That
' object exposes sixteen read-only colours for top-level menus, submenus, opened menus, mouse-over
' states, arrows, separator lines and scroll buttons. Setting MenuColorTheme is the only thing
' that changes them: the setter picks a palette, writes all sixteen backing fields and then raises
' PropertyChanged for the theme and for each colour, so bound elements refresh. A new instance
' starts out with the Office palette.
Option Explicit On
Option Strict On
Imports System.Windows
Imports System.Windows.Media

Namespace Common.VB.Styles
Partial Public Class CodexMenuStyle : Inherits ResourceDictionary

   ''' <summary>
   ''' Stays Nothing until the Colors getter first runs.
   ''' </summary>
   Private Shared _Colors As CodexMenuColors = Nothing

   Public Shared ReadOnly Property Colors() As CodexMenuColors
      Get
         ' Creates the instance lazily, on the first read, rather than when the type loads; every
         ' later read returns that same object.
         If IsNothing(_Colors) Then
            _Colors = New CodexMenuColors
         End If

         Return _Colors
      End Get
   End Property

   ''' <summary>
   ''' Groups the menu colours into one object that raises PropertyChanged, so XAML bindings to
   ''' Colors pick up a theme switch without being rebuilt.
   ''' </summary>
   Public Class CodexMenuColors : Inherits Common.VB.Classes.PropertyChangedBase

#Region " Komponenten "

      ''' <summary>
      ''' Each name constant must match its property name exactly, because PropertyChanged listeners
      ''' match by the string that is passed.
      ''' </summary>
      Private Const ArrowColorPropertyName As String = "ArrowColor"
      ''' <summary>
      ''' A ReadOnly auto-property still has a private backing field (_ArrowColor here), and the
      ''' theme setter writes that field directly; the same pattern holds for all sixteen colours.
      ''' </summary>
      Public ReadOnly Property ArrowColor As Windows.Media.Color
      Private Const LineColorPropertyName As String = "LineColor"
      Public ReadOnly Property LineColor As Windows.Media.Color
      Private Const MenuColorThemePropertyName As String = "MenuColorTheme"
      ''' <summary>
      ''' Holds the default enum value until the constructor assigns Office.
      ''' </summary>
      Private _MenuColorTheme As EnumCodexMenuColorTheme
      Public Property MenuColorTheme As EnumCodexMenuColorTheme
         Get
            Return _MenuColorTheme
         End Get
         Set(ByVal value As EnumCodexMenuColorTheme)
            ' The new value is stored before the palette is chosen, so the field already holds it
            ' even when the Case Else branch rejects it.
            _MenuColorTheme = value
            ' Every known case assigns all sixteen colour fields, so no colour from the previous
            ' theme is left behind; a new case has to do the same.
            Select Case _MenuColorTheme

               Case EnumCodexMenuColorTheme.Red
                  ' FromRgb always gives full opacity (alpha 255), so these palettes have no
                  ' transparency.
                  Dim White As Windows.Media.Color = System.Windows.Media.Color.FromRgb(255, 255, 255)
                  Dim Red As Windows.Media.Color = System.Windows.Media.Color.FromRgb(227, 7, 19)

                  _ArrowColor = White
                  _LineColor = White
                  _MenuOpenedBackgroundColor = White
                  _MenuOpenedBorderColor = Red
                  _MenuOpenedForegroundColor = Red
                  _ScrollButtonPressedColor = White
                  _SubMenuBackgroundColor = Red
                  _SubMenuForegroundColor = White
                  _SubMenuMouseOverBackgroundColor = White
                  _SubMenuMouseOverBorderColor = Red
                  _SubMenuMouseOverForegroundColor = Red
                  _TopLevelMenuBackgroundColor = Red
                  _TopLevelMenuForegroundColor = White
                  _TopLevelMenuMouseOverBackgroundColor = White
                  _TopLevelMenuMouseOverBorderColor = Red
                  _TopLevelMenuMouseOverForegroundColor = Red

               ' Same roles as the Red theme, but the colours swap: in this theme red is the
               ' highlight for mouse-over and opened menus, and the bars use the two dark blues.
               Case EnumCodexMenuColorTheme.Blue
                  Dim White As Windows.Media.Color = System.Windows.Media.Color.FromRgb(255, 255, 255)
                  Dim Red As Windows.Media.Color = System.Windows.Media.Color.FromRgb(231, 31, 26)
                  Dim DarkBlue1 As Windows.Media.Color = System.Windows.Media.Color.FromRgb(23, 42, 82)
                  Dim DarkBlue2 As Windows.Media.Color = System.Windows.Media.Color.FromRgb(95, 109, 136)

                  _ArrowColor = White
                  _LineColor = White
                  _MenuOpenedBackgroundColor = Red
                  _MenuOpenedBorderColor = Red
                  _MenuOpenedForegroundColor = White
                  _ScrollButtonPressedColor = Red
                  _SubMenuBackgroundColor = DarkBlue2
                  _SubMenuForegroundColor = White
                  _SubMenuMouseOverBackgroundColor = Red
                  _SubMenuMouseOverBorderColor = Red
                  _SubMenuMouseOverForegroundColor = White
                  _TopLevelMenuBackgroundColor = DarkBlue1
                  _TopLevelMenuForegroundColor = White
                  _TopLevelMenuMouseOverBackgroundColor = Red
                  _TopLevelMenuMouseOverBorderColor = Red
                  _TopLevelMenuMouseOverForegroundColor = White

               ' Unlike the other themes, the arrow colour here differs from the line colour:
               ' arrows use the light gray, lines use white.
               Case EnumCodexMenuColorTheme.Online
                  Dim Gray As Windows.Media.Color = System.Windows.Media.Color.FromRgb(62, 61, 64)
                  Dim Gray2 As Windows.Media.Color = System.Windows.Media.Color.FromRgb(232, 236, 239)
                  Dim Red As Windows.Media.Color = System.Windows.Media.Color.FromRgb(231, 31, 26)
                  Dim White As Windows.Media.Color = System.Windows.Media.Color.FromRgb(255, 255, 255)

                  _ArrowColor = Gray2
                  _LineColor = White
                  _MenuOpenedBackgroundColor = White
                  _MenuOpenedBorderColor = Gray
                  _MenuOpenedForegroundColor = Gray
                  _ScrollButtonPressedColor = Red
                  _SubMenuBackgroundColor = Gray
                  _SubMenuForegroundColor = Gray2
                  _SubMenuMouseOverBackgroundColor = White
                  _SubMenuMouseOverBorderColor = Gray
                  _SubMenuMouseOverForegroundColor = Gray
                  _TopLevelMenuBackgroundColor = Gray
                  _TopLevelMenuForegroundColor = Gray2
                  _TopLevelMenuMouseOverBackgroundColor = Red
                  _TopLevelMenuMouseOverBorderColor = Red
                  _TopLevelMenuMouseOverForegroundColor = Gray2

               ' Mouse-over and opened states share one light yellow fill with a light orange
               ' border, while the text stays black in every state.
               Case EnumCodexMenuColorTheme.Classic
                  Dim Black As Windows.Media.Color = System.Windows.Media.Color.FromRgb(0, 0, 0)
                  Dim DarkGray As Windows.Media.Color = System.Windows.Media.Color.FromRgb(160, 160, 160)
                  Dim LightBlue As Windows.Media.Color = System.Windows.Media.Color.FromRgb(210, 213, 232)
                  Dim LightGray1 As Windows.Media.Color = System.Windows.Media.Color.FromRgb(250, 250, 250)
                  Dim LightOrange As Windows.Media.Color = System.Windows.Media.Color.FromRgb(255, 201, 43)
                  Dim LightYellow As Windows.Media.Color = System.Windows.Media.Color.FromRgb(255, 251, 206)

                  _ArrowColor = Black
                  _LineColor = DarkGray
                  _MenuOpenedBackgroundColor = LightYellow
                  _MenuOpenedBorderColor = LightOrange
                  _MenuOpenedForegroundColor = Black
                  _ScrollButtonPressedColor = LightOrange
                  _SubMenuBackgroundColor = LightGray1
                  _SubMenuForegroundColor = Black
                  _SubMenuMouseOverBackgroundColor = LightYellow
                  _SubMenuMouseOverBorderColor = LightOrange
                  _SubMenuMouseOverForegroundColor = Black
                  _TopLevelMenuBackgroundColor = LightBlue
                  _TopLevelMenuForegroundColor = Black
                  _TopLevelMenuMouseOverBackgroundColor = LightYellow
                  _TopLevelMenuMouseOverBorderColor = LightOrange
                  _TopLevelMenuMouseOverForegroundColor = Black

               ' Colours come from ARGB hex strings instead of FromRgb; for example "#FF19478A"
               ' gives alpha 255, R 25, G 71, B 138.
               Case EnumCodexMenuColorTheme.Office
                  ' ConvertFromString returns Object, so Option Strict requires the CType; a
                  ' malformed string would throw here and stop the setter before any notification
                  ' is raised.
                  _ArrowColor = CType(ColorConverter.ConvertFromString("#FF444444"), Windows.Media.Color)
                  _LineColor = CType(ColorConverter.ConvertFromString("#FFABABAB"), Windows.Media.Color)
                  _MenuOpenedBackgroundColor = CType(ColorConverter.ConvertFromString("#FF19478A"), Windows.Media.Color)
                  _MenuOpenedBorderColor = CType(ColorConverter.ConvertFromString("#FF19478A"), Windows.Media.Color)
                  _MenuOpenedForegroundColor = CType(ColorConverter.ConvertFromString("#FFF9F9F9"), Windows.Media.Color)
                  _ScrollButtonPressedColor = CType(ColorConverter.ConvertFromString("#FFAEAEAE"), Windows.Media.Color)
                  _SubMenuBackgroundColor = CType(ColorConverter.ConvertFromString("#FFFFFFFF"), Windows.Media.Color)
                  _SubMenuForegroundColor = CType(ColorConverter.ConvertFromString("#FF444444"), Windows.Media.Color)
                  _SubMenuMouseOverBackgroundColor = CType(ColorConverter.ConvertFromString("#FF3E6DB6"), Windows.Media.Color)
                  _SubMenuMouseOverBorderColor = CType(ColorConverter.ConvertFromString("#FF3E6DB6"), Windows.Media.Color)
                  _SubMenuMouseOverForegroundColor = CType(ColorConverter.ConvertFromString("#FFF9F9F9"), Windows.Media.Color)
                  _TopLevelMenuBackgroundColor = CType(ColorConverter.ConvertFromString("#FFF1F1F1"), Windows.Media.Color)
                  _TopLevelMenuForegroundColor = CType(ColorConverter.ConvertFromString("#FF444444"), Windows.Media.Color)
                  _TopLevelMenuMouseOverBackgroundColor = CType(ColorConverter.ConvertFromString("#FF3E6DB6"), Windows.Media.Color)
                  _TopLevelMenuMouseOverBorderColor = CType(ColorConverter.ConvertFromString("#FF3E6DB6"), Windows.Media.Color)
                  _TopLevelMenuMouseOverForegroundColor = CType(ColorConverter.ConvertFromString("#FFF9F9F9"), Windows.Media.Color)

               ' Uses mostly pure primary and secondary colours, one per role, so each menu
               ' element shows up clearly on screen.
               Case EnumCodexMenuColorTheme.Bunt
                  _ArrowColor = CType(ColorConverter.ConvertFromString("#FF0000FF"), Windows.Media.Color)
                  _LineColor = CType(ColorConverter.ConvertFromString("#FF00FF00"), Windows.Media.Color)
                  _MenuOpenedBackgroundColor = CType(ColorConverter.ConvertFromString("#FF00FFFF"), Windows.Media.Color)
                  _MenuOpenedBorderColor = CType(ColorConverter.ConvertFromString("#FFFFFFFF"), Windows.Media.Color)
                  _MenuOpenedForegroundColor = CType(ColorConverter.ConvertFromString("#FF808080"), Windows.Media.Color)
                  _ScrollButtonPressedColor = CType(ColorConverter.ConvertFromString("#FFFF00FF"), Windows.Media.Color)
                  _SubMenuBackgroundColor = CType(ColorConverter.ConvertFromString("#FFFF0000"), Windows.Media.Color)
                  _SubMenuForegroundColor = CType(ColorConverter.ConvertFromString("#FFFFFFFF"), Windows.Media.Color)
                  _SubMenuMouseOverBackgroundColor = CType(ColorConverter.ConvertFromString("#FF000000"), Windows.Media.Color)
                  _SubMenuMouseOverBorderColor = CType(ColorConverter.ConvertFromString("#FFFF00FF"), Windows.Media.Color)
                  _SubMenuMouseOverForegroundColor = CType(ColorConverter.ConvertFromString("#FFFFFF00"), Windows.Media.Color)
                  _TopLevelMenuBackgroundColor = CType(ColorConverter.ConvertFromString("#FFFF00FF"), Windows.Media.Color)
                  _TopLevelMenuForegroundColor = CType(ColorConverter.ConvertFromString("#FF808000"), Windows.Media.Color)
                  _TopLevelMenuMouseOverBackgroundColor = CType(ColorConverter.ConvertFromString("#FF804040"), Windows.Media.Color)
                  _TopLevelMenuMouseOverBorderColor = CType(ColorConverter.ConvertFromString("#FF00FF00"), Windows.Media.Color)
                  _TopLevelMenuMouseOverForegroundColor = CType(ColorConverter.ConvertFromString("#FF00FFFF"), Windows.Media.Color)

               ' An unknown value only shows an error box; the colour fields keep the previous
               ' theme's values, while MenuColorTheme already returns the unknown value.
               Case Else
                  MessageBox.Show(String.Concat("Unbekanntes Farbschema: ", _MenuColorTheme.ToString), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            End Select

            ' Notifications are raised only after all fields are written, so no listener sees a
            ' half-switched palette; they are raised even when the value is unchanged or unknown.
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
      ''' The remaining name constants and colour properties follow the same pattern: a public
      ''' getter over a field that only the MenuColorTheme setter writes.
      ''' </summary>
      Private Const MenuOpenedBackgroundColorPropertyName As String = "MenuOpenedBackgroundColor"
      Public ReadOnly Property MenuOpenedBackgroundColor As Windows.Media.Color
      Private Const MenuOpenedBorderColorPropertyName As String = "MenuOpenedBorderColor"
      Public ReadOnly Property MenuOpenedBorderColor As Windows.Media.Color
      Private Const MenuOpenedForegroundColorPropertyName As String = "MenuOpenedForegroundColor"
      Public ReadOnly Property MenuOpenedForegroundColor As Windows.Media.Color
      Private Const ScrollButtonPressedColorPropertyName As String = "ScrollButtonPressedColor"
      Public ReadOnly Property ScrollButtonPressedColor As Windows.Media.Color
      Private Const SubMenuBackgroundColorPropertyName As String = "SubMenuBackgroundColor"
      Public ReadOnly Property SubMenuBackgroundColor As Windows.Media.Color
      Private Const SubMenuForegroundColorPropertyName As String = "SubMenuForegroundColor"
      Public ReadOnly Property SubMenuForegroundColor As Windows.Media.Color
      Private Const SubMenuMouseOverBackgroundColorPropertyName As String = "SubMenuMouseOverBackgroundColor"
      Public ReadOnly Property SubMenuMouseOverBackgroundColor As Windows.Media.Color
      Private Const SubMenuMouseOverBorderColorPropertyName As String = "SubMenuMouseOverBorderColor"
      Public ReadOnly Property SubMenuMouseOverBorderColor As Windows.Media.Color
      Private Const SubMenuMouseOverForegroundColorPropertyName As String = "SubMenuMouseOverForegroundColor"
      Public ReadOnly Property SubMenuMouseOverForegroundColor As Windows.Media.Color
      Private Const TopLevelMenuBackgroundColorPropertyName As String = "TopLevelMenuBackgroundColor"
      Public ReadOnly Property TopLevelMenuBackgroundColor As Windows.Media.Color
      Private Const TopLevelMenuForegroundColorPropertyName As String = "TopLevelMenuForegroundColor"
      Public ReadOnly Property TopLevelMenuForegroundColor As Windows.Media.Color
      Private Const TopLevelMenuMouseOverBackgroundColorPropertyName As String = "TopLevelMenuMouseOverBackgroundColor"
      Public ReadOnly Property TopLevelMenuMouseOverBackgroundColor As Windows.Media.Color
      Private Const TopLevelMenuMouseOverBorderColorPropertyName As String = "TopLevelMenuMouseOverBorderColor"
      Public ReadOnly Property TopLevelMenuMouseOverBorderColor As Windows.Media.Color
      Private Const TopLevelMenuMouseOverForegroundColorPropertyName As String = "TopLevelMenuMouseOverForegroundColor"
      Public ReadOnly Property TopLevelMenuMouseOverForegroundColor As Windows.Media.Color

#End Region

      ''' <summary>
      ''' Going through the property rather than the field runs the full setter, so the colours are
      ''' filled and the notifications fire from the start.
      ''' </summary>
      Public Sub New()
         MenuColorTheme = EnumCodexMenuColorTheme.Office
      End Sub

   End Class

End Class
End Namespace
