' A Freezable that carries one bindable Data value of any type. Being a Freezable, a resource
' instance can receive the value through a binding and pass it on to bindings that reference the
' proxy.
Imports System.Windows

Namespace Common.VB.Classes
    Public Class BindingProxy : Inherits Freezable

        Public Shared ReadOnly DataProperty As DependencyProperty = _
            DependencyProperty.Register("Data", _
                                        GetType(Object), _
                                        GetType(BindingProxy), _
                                        New UIPropertyMetadata(Nothing))

        Public Property Data() As Object
            Get
                Return GetValue(DataProperty)
            End Get

            Set(ByVal value As Object)
                SetValue(DataProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Freezable needs this factory to create new instances, for example when cloning.
        ''' </summary>
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New BindingProxy
        End Function

    End Class
End Namespace
