' Freezable that holds any object in its Data dependency property. Because a Freezable can pick up
' the inherited data context and can be placed in resources, markup can bind to Data and then
' reach that value through a StaticResource reference.
Imports System.Windows

Namespace Common.Classes
Public Class BindingProxy
    Inherits Freezable

#Region " Static Data Property "

    Public Shared ReadOnly DataProperty As DependencyProperty = _
        DependencyProperty.Register(name:="Data", _
                                    propertyType:=GetType(Object), _
                                    ownerType:=GetType(BindingProxy), _
                                    typeMetadata:=New UIPropertyMetadata(Nothing))


#End Region ' Static Data Property

#Region " CTor "

#End Region ' CTor

#Region " Properties "

    Public Property Data As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property

#End Region ' Properties

#Region " Public Methods "

    ''' <summary>
    ''' Freezable requires this override. Cloning and other copy operations create new instances
    ''' through it, so it must return a new BindingProxy.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingProxy()
    End Function

#End Region ' Public Methods

#Region " Private Methods "

#End Region ' Private Methods

End Class
End Namespace
