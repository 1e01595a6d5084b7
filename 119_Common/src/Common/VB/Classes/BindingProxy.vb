' Stores one object of any type in the Data dependency property of a Freezable; the Data property
' reads and writes that same dependency property through GetValue and SetValue.
Imports System.Windows

Namespace Common.VB.Classes
Public Class BindingProxy
#Region "Statische Variable"
    Inherits Freezable

#Region "DataProperty"

    Public Shared ReadOnly DataProperty As DependencyProperty =
        DependencyProperty.Register("Data",
                                    GetType(Object),
                                    GetType(BindingProxy),
                                    New UIPropertyMetadata(Nothing))


#End Region
#End Region

    ''' <summary>
    ''' Freezable calls this when it needs a new instance, for example when cloning, so it must
    ''' return this same type.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingProxy()
    End Function

#Region "Eigenschaften"

    Public Property Data() As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property

#End Region

End Class
End Namespace
