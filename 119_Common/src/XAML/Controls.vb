' Lets markup set an element's font size, text colour and style by short names. Each attached
' property stores only the name, and its change callback turns that name into a real value and
' writes it to the matching WPF property of the same element. The _Colors table is the only source
' of role colours. The second namespace holds a converter between Boolean and Visibility for
' bindings.
Namespace Common.XAML.Controls
    ''' <summary>
    ''' Attached properties of the dialogs' markup (Common/VB/Dialogs/ZeitraumAuswahl.xaml): a font size by its step
    ''' name (B0 = base size, B1..B9 one point larger each), a text colour by its role name (Text, Accent, Error) and a
    ''' style, each applied to the control it is set on.
    ''' </summary>
    Public Class Attached

        ''' <summary>
        ''' Keys are case-sensitive, and a role name not listed here makes the lookup in the change
        ''' callbacks throw KeyNotFoundException.
        ''' </summary>
        Private Shared ReadOnly _Colors As New Dictionary(Of String, Brush) From {
            {"Text", Brushes.Black}, {"Accent", Brushes.SteelBlue}, {"Error", Brushes.Firebrick}}

        ''' <summary>
        ''' The callback runs only when the stored name changes. It strips leading upper-case B's,
        ''' and Val reads the leading digits, so "B3" gives 15.0, while "b3" or a name without
        ''' digits gives 12.0.
        ''' </summary>
        Public Shared ReadOnly FontSizeProperty As DependencyProperty = DependencyProperty.RegisterAttached("FontSize", GetType(String), GetType(Attached),
            New PropertyMetadata(Nothing, Sub(d, e) d.SetValue(TextElement.FontSizeProperty, 12.0 + CInt(Val(CStr(e.NewValue).TrimStart("B"c))))))
        Public Shared Function GetFontSize(d As DependencyObject) As String
            Return CStr(d.GetValue(FontSizeProperty))
        End Function
        Public Shared Sub SetFontSize(d As DependencyObject, value As String)
            d.SetValue(FontSizeProperty, value)
        End Sub

        ''' <summary>
        ''' Writes TextElement.Foreground, which inherits down the tree, so text inside the element
        ''' takes the colour too; "Accent" gives SteelBlue.
        ''' </summary>
        Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.RegisterAttached("Foreground", GetType(String), GetType(Attached),
            New PropertyMetadata(Nothing, Sub(d, e) d.SetValue(TextElement.ForegroundProperty, _Colors(CStr(e.NewValue)))))
        Public Shared Function GetForeground(d As DependencyObject) As String
            Return CStr(d.GetValue(ForegroundProperty))
        End Function
        Public Shared Sub SetForeground(d As DependencyObject, value As String)
            d.SetValue(ForegroundProperty, value)
        End Sub

        ''' <summary>
        ''' Same lookup as Foreground, but written through Control.ForegroundProperty.
        ''' </summary>
        Public Shared ReadOnly ForeColorProperty As DependencyProperty = DependencyProperty.RegisterAttached("ForeColor", GetType(String), GetType(Attached),
            New PropertyMetadata(Nothing, Sub(d, e) d.SetValue(Control.ForegroundProperty, _Colors(CStr(e.NewValue)))))
        Public Shared Function GetForeColor(d As DependencyObject) As String
            Return CStr(d.GetValue(ForeColorProperty))
        End Function
        Public Shared Sub SetForeColor(d As DependencyObject, value As String)
            d.SetValue(ForeColorProperty, value)
        End Sub

        ''' <summary>
        ''' The Style object is passed through unchanged and becomes the element's own Style,
        ''' replacing any style set before.
        ''' </summary>
        Public Shared ReadOnly StyleProperty As DependencyProperty = DependencyProperty.RegisterAttached("Style", GetType(Style), GetType(Attached),
            New PropertyMetadata(Nothing, Sub(d, e) d.SetValue(FrameworkElement.StyleProperty, e.NewValue)))
        Public Shared Function GetStyle(d As DependencyObject) As Style
            Return CType(d.GetValue(StyleProperty), Style)
        End Function
        Public Shared Sub SetStyle(d As DependencyObject, value As Style)
            d.SetValue(StyleProperty, value)
        End Sub

    End Class
End Namespace

Namespace Common.XAML.Converter
    ''' <summary>
    ''' True → Visible, False → Collapsed (and back).
    ''' </summary>
    Public Class BoolToVisibilityConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing or any non-Boolean value gives Collapsed, never Hidden.
            Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Visible, Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only Visible maps back to True; Hidden, Collapsed and non-Visibility values give
            ' False.
            Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
        End Function
    End Class
End Namespace
