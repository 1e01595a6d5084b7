' Switches a WPF ResourceDictionary between Telerik themes by replacing its theme merged
' dictionaries with ones built from a theme name and a list of assembly names. It also supplies a
' matching background colour for each theme. The theme names are string constants gathered lazily
' into Themes, which SetTheme uses to reject unknown names. Order matters in SetTheme: the theme
' dictionaries are added before the other merged dictionaries, which are taken out and put back
' after them.
Imports System.Windows
Imports System.Windows.Media

Namespace Common.VB.Classes
Public Class TelerikThemeHelper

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

	''' <summary>
	''' Filled on the first read of Themes and reused afterwards.
	''' </summary>
	Private Shared _Themes As String()

#Region " Properties "

	Public Shared ReadOnly Property Themes As String()
		Get
			If IsNothing(_Themes) Then
				_Themes = {Crystal, Expression_Dark, Fluent, Green, Material, Office2013, Office2016, Office2016Touch, Office_Black, Office_Blue, Office_Silver, Summer, Transparent, Vista, VisualStudio2013, VisualStudio2019, Windows7, Windows8, Windows8Touch}
			End If
			Return _Themes
		End Get
	End Property

#End Region

#Region " Create ResourceDictionary "

	Private Shared Function CreateThemeResourceDictionary(ByVal pstrTelerikTheme As String, ByVal pstrTelerikAssembly As String) As ResourceDictionary
		' {0} is the theme and {1} the assembly name. Fluent and Telerik.Windows.Controls give
		' /Telerik.Windows.Themes.Fluent;component/Themes/Telerik.Windows.Controls.xaml, a
		' component resource path inside the theme assembly.
		Dim strUri As String = String.Format("/Telerik.Windows.Themes.{0};component/Themes/{1}.xaml", pstrTelerikTheme, pstrTelerikAssembly)
		' Setting Source loads the referenced XAML into the new dictionary.
		Dim objRD As New ResourceDictionary() With {.Source = New Uri(strUri, UriKind.RelativeOrAbsolute)}
		Return objRD
	End Function

#End Region

#Region " GetTheme "

	''' <summary>
	''' Names outside the list, including Nothing, fall to Case Else and get opaque white.
	''' </summary>
	Public Shared Function GetThemeBackgroundColor(ByVal pstrTelerikTheme As String) As Color
		Dim objThemeColor As Color
		Select Case pstrTelerikTheme
			Case Crystal : objThemeColor = Color.FromArgb(255, 234, 234, 234)
			Case Expression_Dark : objThemeColor = Color.FromArgb(255, 29, 29, 29)
			Case Fluent : objThemeColor = Color.FromArgb(255, 242, 242, 242)
			Case Green : objThemeColor = Color.FromArgb(255, 19, 19, 19)
			Case Material : objThemeColor = Color.FromArgb(255, 250, 250, 250)
			Case Office_Black : objThemeColor = Color.FromArgb(255, 191, 191, 191)
			Case Office_Blue : objThemeColor = Color.FromArgb(255, 191, 219, 255)
			Case Office_Silver : objThemeColor = Color.FromArgb(255, 210, 213, 232)
			Case Office2013 : objThemeColor = Color.FromArgb(255, 255, 255, 255)
			Case Office2016 : objThemeColor = Color.FromArgb(255, 255, 255, 255)
			Case Office2016Touch : objThemeColor = Color.FromArgb(255, 255, 255, 255)
			Case Summer : objThemeColor = Color.FromArgb(255, 240, 240, 240)
			' Transparent is the only entry with alpha 0, so its white is fully see-through.
			Case Transparent : objThemeColor = Color.FromArgb(0, 255, 255, 255)
			Case Vista : objThemeColor = Color.FromArgb(255, 240, 240, 240)
			Case VisualStudio2013 : objThemeColor = Color.FromArgb(255, 238, 238, 242)
			Case VisualStudio2019 : objThemeColor = Color.FromArgb(255, 242, 245, 252)
			Case Windows7 : objThemeColor = Color.FromArgb(255, 219, 228, 237)
			Case Windows8 : objThemeColor = Color.FromArgb(255, 255, 255, 255)
			Case Windows8Touch : objThemeColor = Color.FromArgb(255, 255, 255, 255)
			Case Else : objThemeColor = Color.FromArgb(255, 255, 255, 255)
		End Select
		Return objThemeColor
	End Function

#End Region

#Region " Set Theme "

	''' <summary>
	''' Theme dictionaries are recognised only by a Source starting with /Telerik.Windows.Themes.,
	''' so dictionaries without a Source count as other dictionaries and are kept.
	''' </summary>
	Public Shared Sub SetTheme(ByVal pResources As ResourceDictionary, ByVal pstrTelerikTheme As String, ByVal plisAssemblyNames As List(Of String))
		' A name outside Themes leaves the dictionary untouched.
		If Themes.Contains(pstrTelerikTheme) Then
			' Old Telerik ResourceDictionaries
			Dim lisOldTelerikRds As List(Of ResourceDictionary) = pResources.MergedDictionaries.Where(Function(rd) rd.Source IsNot Nothing AndAlso rd.Source.ToString().StartsWith("/Telerik.Windows.Themes.")).ToList()

			' Remove old Theme
			lisOldTelerikRds.ForEach(Sub(rd) pResources.MergedDictionaries.Remove(rd))

			' Remove the other ResourceDictionaries, so they follow the new Theme
			Dim lisTelerikRds As List(Of ResourceDictionary) = pResources.MergedDictionaries.Where(Function(rd) Not lisOldTelerikRds.Contains(rd)).ToList()
			' All remaining dictionaries are removed here and re-added after the theme ones. In
			' merged dictionaries the later entry wins a key lookup, so the application's own
			' dictionaries keep precedence over the theme's keys.
			lisTelerikRds.ForEach(Sub(rd) pResources.MergedDictionaries.Remove(rd))

			' Add new Theme
			plisAssemblyNames.ForEach(Sub(strAssemblyName) pResources.MergedDictionaries.Add(CreateThemeResourceDictionary(pstrTelerikTheme, strAssemblyName)))

			' Add the other ResourceDictionaries again (refresh)
			lisTelerikRds.ForEach(Sub(rd) pResources.MergedDictionaries.Add(rd))
		End If
	End Sub

#End Region

End Class
End Namespace
