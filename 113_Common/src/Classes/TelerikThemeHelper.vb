' Supplies Telerik theme names as constants and two lookups keyed by them. One builds a
' ResourceDictionary that loads a theme's XAML for one Telerik assembly; the other maps a theme to
' a background Color. The same strings serve as the assembly suffix in the component URI and as
' Select Case keys. A new theme therefore needs a constant, a matching case and its theme assembly
' available to the application.
Imports System.Windows
Imports System.Windows.Media

Namespace Classes

    Public Class TelerikThemeHelper

        ''' <summary>
        ''' Each value must match the suffix of a Telerik.Windows.Themes assembly exactly, because
        ''' CreateThemeResourceDictionary pastes it into the component URI.
        ''' </summary>
        Public Const Expression_Dark As String = "Expression_Dark"
        Public Const Green As String = "Green"
        Public Const Material As String = "Material"
        Public Const Office2013 As String = "Office2013"
        Public Const Office2016 As String = "Office2016"
        Public Const Office2016Touch As String = "Office2016Touch"
        Public Const Office_Black As String = "Office_Black"
        Public Const Office_Blue As String = "Office_Blue"
        Public Const Office_Silver As String = "Office_Silver"
        Public Const Summer As String = "Summer"
        Public Const Transparent As String = "Transparent"
        Public Const Vista As String = "Vista"
        Public Const VisualStudio2013 As String = "VisualStudio2013"
        Public Const Windows7 As String = "Windows7"
        Public Const Windows8 As String = "Windows8"
        Public Const Windows8Touch As String = "Windows8Touch"

        ''' <summary>
        ''' Erzeugt das ResourceDictionary für das angegebene Telerikthema für das spezifizierte Telerik-Assembly
        ''' </summary>
        Public Shared Function CreateThemeResourceDictionary(ByVal pstrTelerikTheme As String, ByVal pstrTelerikAssembly As String) As ResourceDictionary

            ' Example: theme Office2016 and assembly Telerik.Windows.Controls give
            ' /Telerik.Windows.Themes.Office2016;component/Themes/Telerik.Windows.Controls.xaml, a
            ' relative pack URI resolved against the application.
            Dim _themeResourceDictStr As String = String.Format("/Telerik.Windows.Themes.{0};component/Themes/{1}.xaml", pstrTelerikTheme, pstrTelerikAssembly)
            Dim _themeResourceDict As New ResourceDictionary
            ' Setting Source loads the referenced XAML at once, so an unknown theme or assembly
            ' name fails here rather than when the dictionary is merged.
            _themeResourceDict.Source = New Uri(_themeResourceDictStr, UriKind.RelativeOrAbsolute)

            Return _themeResourceDict
        End Function

        ''' <summary>
        ''' Returns the background color of the specified telerik theme
        ''' </summary>
        ''' <param name="pstrTelerikTheme">The name of the desired telerik theme (ie. Office_Black)</param>
        ''' <returns>The background color of the specified telerik theme</returns>
        Public Shared Function GetThemeBackgroundColor(ByVal pstrTelerikTheme As String) As Color
            ' Values are ARGB with alpha first; every theme except Transparent is fully opaque
            ' with alpha 255.
            Select Case pstrTelerikTheme
                Case Expression_Dark
                    Return Color.FromArgb(255, 29, 29, 29)
                Case Green
                    Return Color.FromArgb(255, 19, 19, 19)
                Case Material
                    Return Color.FromArgb(255, 250, 250, 250)
                Case Office_Black
                    Return Color.FromArgb(255, 191, 191, 191)
                Case Office_Blue
                    Return Color.FromArgb(255, 191, 219, 255)
                Case Office_Silver
                    Return Color.FromArgb(255, 210, 213, 232)
                Case Office2013
                    Return Color.FromArgb(255, 255, 255, 255)
                Case Office2016
                    Return Color.FromArgb(255, 255, 255, 255)
                Case Office2016Touch
                    Return Color.FromArgb(255, 255, 255, 255)
                Case Summer
                    Return Color.FromArgb(255, 240, 240, 240)
                Case Transparent
                    ' Alpha 0 makes this the only see-through result, so content behind the
                    ' control shows.
                    Return Color.FromArgb(0, 255, 255, 255)
                Case Vista
                    Return Color.FromArgb(255, 240, 240, 240)
                Case VisualStudio2013
                    Return Color.FromArgb(255, 238, 238, 242)
                Case Windows7
                    Return Color.FromArgb(255, 219, 228, 237)
                Case Windows8
                    Return Color.FromArgb(255, 255, 255, 255)
                Case Windows8Touch
                    Return Color.FromArgb(255, 255, 255, 255)
                ' Any unrecognised name, including Nothing or a different spelling, returns the
                ' same opaque color as Office2013.
                Case Else
                    'Default color if the theme does not match any of the implemented themes
                    Return Color.FromArgb(255, 255, 255, 255)
            End Select
        End Function

    End Class
End Namespace
