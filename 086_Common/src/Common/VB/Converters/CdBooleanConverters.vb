' Converters for WPF bindings. A generic base class maps a Boolean onto one of two configured
' values and maps back by comparing with the "true" value. BooleanToVisibilityConverter fixes that
' pair to Visible and Collapsed. IconToImageSourceConverter turns a System.Drawing Icon into a WPF
' BitmapSource, so an image can bind to the Icon property of the message box view model.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging

Namespace Common.VB.Converters
  Public Class BooleanConverterBaseClass(Of T)
    Implements IValueConverter


    ''' <summary>
    ''' The two values are fixed at construction and used by both conversion directions, so they
    ''' should differ or ConvertBack cannot tell them apart.
    ''' </summary>
    Public Sub New(trueValue As T, falseValue As T)
      MyBase.New()
      Me.True = trueValue
      Me.False = falseValue
    End Sub


    Public Property [True] As T


    Public Property [False] As T


    Public Overridable Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      ' Anything that is not a Boolean, including Nothing or the string "True", yields the False
      ' value.
      Return If(TypeOf value Is Boolean AndAlso CType(value, Boolean), Me.True, Me.False)
    End Function


    Public Overridable Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Only a value of type T that equals the True value gives True; Nothing or any other value
      ' gives False.
      Return TypeOf value Is T AndAlso EqualityComparer(Of T).Default.Equals(CType(value, T), Me.True)
    End Function
  End Class


  Public NotInheritable Class BooleanToVisibilityConverter
    Inherits BooleanConverterBaseClass(Of Visibility)


    Public Sub New()
      ' Visibility.Hidden is neither configured value, so in ConvertBack it maps to False just
      ' like Collapsed.
      MyBase.New(Visibility.Visible, Visibility.Collapsed)
    End Sub
  End Class


  Public Class IconToImageSourceConverter
    Implements IValueConverter

    'In the Convert method, take the Icon created in the ViewModel
    'and return the corresponding ImageSource
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As System.Globalization.CultureInfo) As Object _
                         Implements IValueConverter.Convert
      Dim uIcon As Icon = TryCast(value, Icon)
      ' A value that is not an Icon, such as the Nothing returned for MessageBoxImage.None, gives
      ' no image instead of an exception.
      If IsNothing(uIcon) Then Return Nothing

      ' An empty rectangle takes the whole icon, and empty size options keep its native pixel
      ' size.
      Dim imgSource As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(uIcon.Handle,
                                                                          Windows.Int32Rect.Empty,
                                                                          BitmapSizeOptions.FromEmptyOptions())
      Return imgSource
    End Function

    'ConvertBack is not implemented for a OneWay binding.
    Public Function ConvertBack(ByVal value As Object, _
                                ByVal targetType As Type, _
                                ByVal parameter As Object, _
                                ByVal culture As System.Globalization.CultureInfo) As Object _
                            Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class
End Namespace
