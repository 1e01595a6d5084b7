Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Namespace Common.VB.Bases
    ''' <summary>
    ''' Markup extension that gives the application resource of the key Name; ResourceType "Image" wraps an image source
    ''' in an Image element (menu icons and links of the configuration window). A key that no resource holds gives Nothing.
    ''' </summary>
    Public Class ResourceLoaderExtension
        Inherits MarkupExtension

        Public Property ResourceType As String
        Public Property Name As String

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Dim res = If(Application.Current Is Nothing, Nothing, Application.Current.TryFindResource(Name))
            If String.Equals(ResourceType, "Image") AndAlso TypeOf res Is Media.ImageSource Then Return New Image With {.Source = res}
            Return res
        End Function
    End Class
End Namespace
