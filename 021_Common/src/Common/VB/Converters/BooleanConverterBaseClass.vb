' Generic WPF value converter that maps a Boolean onto one of two values of type T given to the
' constructor, and maps such a value back to a Boolean.
Imports System.Globalization
Imports System.Windows.Data

Namespace Common.VB.Converters
    ''' <summary>
    ''' Converts True if the value is true, and False if the value is false.
    ''' </summary>
    Public Class BooleanConverterBaseClass(Of T)
        Implements IValueConverter

        Public Sub New(trueValue As T, falseValue As T)
            [True] = trueValue
            [False] = falseValue
        End Sub

        Public Property [True]() As T
            Get
                Return m_True
            End Get
            Set
                m_True = Value
            End Set
        End Property
        Private m_True As T
        Public Property [False]() As T
            Get
                Return m_False
            End Get
            Set
                m_False = Value
            End Set
        End Property
        Private m_False As T
        Public Overridable Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Only a boxed Boolean True gives [True]; Nothing, False, or any other type such as
            ' the string "True" gives [False].
            Return If(TypeOf value Is Boolean AndAlso CBool(value), [True], [False])
        End Function
        Public Overridable Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Returns True only for a T equal to [True] by the default comparer; [False], any
            ' third value and Nothing all give False.
            Return TypeOf value Is T AndAlso EqualityComparer(Of T).Default.Equals(CType(value, T), [True])
        End Function
    End Class
End Namespace
