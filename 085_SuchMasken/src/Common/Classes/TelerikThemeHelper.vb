' Lists the Telerik WPF theme names the program knows and switches a ResourceDictionary over to
' one of them. SetTheme rebuilds the merged dictionaries so that one theme dictionary per given
' Telerik assembly comes first and every other dictionary is re-added behind them.
' CreateThemeResourceDictionary builds the component URI for each of those theme dictionaries.
' Themes is the list SetTheme checks a name against. GetThemeBackgroundColor supplies a fixed
' background colour for each theme name, with opaque white as the fallback.
Imports System.Windows
Imports System.Windows.Media

Namespace Common.Classes
Public Class TelerikThemeHelper
#Region "Theme-Konstanten"
  Public Const Crystal As String = "Crystal"
  Public Const Expression_Dark As String = "Expression_Dark"
  Public Const Fluent As String = "Fluent"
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
  Public Const VisualStudio2019 As String = "VisualStudio2019"
  Public Const Windows7 As String = "Windows7"
  Public Const Windows8 As String = "Windows8"
  Public Const Windows8Touch As String = "Windows8Touch"
#End Region

  ''' <summary>
  ''' Filled on the first read of Themes and reused afterwards; the array holds the constants above
  ''' in their declared order.
  ''' </summary>
  Private Shared _Themes As String() = Nothing

  Public Shared ReadOnly Property Themes() As String()
    Get
      If IsNothing(_Themes) Then
        _Themes = New String() {Crystal, Expression_Dark, Fluent, Green, Material, Office2013, Office2016, Office2016Touch, Office_Black, _
                                Office_Blue, Office_Silver, Summer, Transparent, Vista, VisualStudio2013, VisualStudio2019, Windows7, Windows8, Windows8Touch}
      End If

      Return _Themes
    End Get
  End Property

  Public Shared Sub SetTheme(pResources As ResourceDictionary, pstrTelerikTheme As String, _
                             plisAssemblyNames As System.Collections.Generic.List(Of String))

    ' An unknown name, or Nothing, leaves the resources untouched.
    If Not Themes.Contains(pstrTelerikTheme) Then
      Exit Sub
    End If

    ' Dictionaries whose Source starts with "/Telerik.Windows.Themes." are the theme dictionaries
    ' an earlier call added. Removing them first makes a theme change replace the old set instead
    ' of stacking a second one.
    Dim lisTelerikRes = pResources.MergedDictionaries.Where(Function(rd) rd.Source.ToString.StartsWith("/Telerik.Windows.Themes.")).ToList
    lisTelerikRes.ForEach(Sub(rd) pResources.MergedDictionaries.Remove(rd))

    ' Once the Telerik dictionaries are gone, every remaining dictionary lands in this list.
    ' Removing them and re-adding them after the new theme dictionaries keeps them last. Because a
    ' later merged dictionary wins a WPF key lookup, the program's own resources still override
    ' the theme.
    Dim lisOtherRes = pResources.MergedDictionaries.Where(Function(rd) Not lisTelerikRes.Contains(rd)).ToList
    lisOtherRes.ForEach(Sub(rd) pResources.MergedDictionaries.Remove(rd))

    plisAssemblyNames.ForEach(Sub(strAssemblyName) pResources.MergedDictionaries.Add( _
                                                 CreateThemeResourceDictionary(pstrTelerikTheme, strAssemblyName)))

    lisOtherRes.ForEach(Sub(rd) pResources.MergedDictionaries.Add(rd))
  End Sub

  Private Shared Function CreateThemeResourceDictionary(pstrTelerikTheme As String, _
                                                        pstrTelerikAssembly As String) As ResourceDictionary

    ' Example: theme "Fluent" and assembly "Telerik.Windows.Controls" give
    ' "/Telerik.Windows.Themes.Fluent;component/Themes/Telerik.Windows.Controls.xaml". That is the
    ' XAML file inside the theme's own assembly.
    Dim strUri = String.Format("/Telerik.Windows.Themes.{0};component/Themes/{1}.xaml", _
                               pstrTelerikTheme, pstrTelerikAssembly)
    Dim result As New ResourceDictionary
    result.Source = New Uri(strUri, UriKind.RelativeOrAbsolute)

    Return result
  End Function

  Public Shared Function GetThemeBackgroundColor(pstrTelerikTheme As String) As Color
    ' Color.FromArgb takes alpha first. Every case uses &HFF, which is opaque, except Transparent,
    ' whose alpha of &H0 makes the colour fully transparent.
    Dim result As Color

    Select Case pstrTelerikTheme
      Case Crystal : result = Color.FromArgb(&HFF, &HEA, &HEA, &HEA)
      Case Expression_Dark : result = Color.FromArgb(&HFF, &H1D, &H1D, &H1D)
      Case Fluent : result = Color.FromArgb(&HFF, &HF2, &HF2, &HF2)
      Case Green : result = Color.FromArgb(&HFF, &H13, &H13, &H13)
      Case Material : result = Color.FromArgb(&HFF, &HFA, &HFA, &HFA)
      Case Office_Black : result = Color.FromArgb(&HFF, &HBF, &HBF, &HBF)
      Case Office_Blue : result = Color.FromArgb(&HFF, &HBF, &HDB, &HFF)
      Case Office_Silver : result = Color.FromArgb(&HFF, &HD2, &HD5, &HE8)

      Case Office2013 : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)
      Case Office2016 : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)
      Case Office2016Touch : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)
      Case Summer : result = Color.FromArgb(&HFF, &HF0, &HF0, &HF0)
      Case Transparent : result = Color.FromArgb(&H0, &HFF, &HFF, &HFF)
      Case Vista : result = Color.FromArgb(&HFF, &HF0, &HF0, &HF0)
      Case VisualStudio2013 : result = Color.FromArgb(&HFF, &HEE, &HEE, &HF2)
      Case VisualStudio2019 : result = Color.FromArgb(&HFF, &HF2, &HF5, &HFC)
      Case Windows7 : result = Color.FromArgb(&HFF, &HDB, &HE4, &HED)
      Case Windows8 : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)
      Case Windows8Touch : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)

      ' Any name not listed above, including Nothing, gets opaque white.
      Case Else : result = Color.FromArgb(&HFF, &HFF, &HFF, &HFF)
    End Select

    Return result
  End Function

End Class
End Namespace
