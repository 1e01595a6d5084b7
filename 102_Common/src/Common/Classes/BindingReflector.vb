' Collapsed FrameworkElement that copies its Source value into Target whenever Source changes.
' Source binds one-way by default and Target binds two-way by default. Bind Source to one value
' and Target to another, and each new Source value is pushed through Target's binding to that
' other source. Nothing copies back from Target to Source. Both properties are registered in the
' shared constructor.
Imports System.Windows
Imports System.Windows.Data

Namespace Common.Classes
Class BindingReflector
    Inherits FrameworkElement


#Region " Source Dependency Property "

    ''' <summary>
    ''' Assigned once, in the shared constructor.
    ''' </summary>
    Public Shared SourceProperty As DependencyProperty
    Public Property Source() As Object
        Get
            Return GetValue(SourceProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(SourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only Source has a change callback. The reference check skips rewriting Target when it
    ''' already holds the same object. Boxed value types are separate boxes and so are always
    ''' copied.
    ''' </summary>
    Private Shared Sub OnSourceChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.Classes.BindingReflector = DirectCast(d, BindingReflector)
        If oThis.Source IsNot oThis.Target Then
            oThis.Target = oThis.Source
        End If
    End Sub

#End Region ' Source Dependency Property

#Region " Target Dependency Property "

    Public Shared TargetProperty As DependencyProperty
    Public Property Target() As Object
        Get
            Return GetValue(TargetProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(TargetProperty, value)
        End Set
    End Property

#End Region ' Target Dependency Property

    ''' <summary>
    ''' PropertyChanged as the default trigger makes Target's two-way binding write to its source at
    ''' once, not on focus loss.
    ''' </summary>
    Shared Sub New()
        SourceProperty = DependencyProperty.Register("Source", GetType(Object), _
                                                        GetType(Common.Classes.BindingReflector), _
                                                        New FrameworkPropertyMetadata() With _
                                                            {
                                                                .DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged, _
                                                                .BindsTwoWayByDefault = False, _
                                                                .PropertyChangedCallback = New PropertyChangedCallback(AddressOf OnSourceChanged)} _
                                                            )
        TargetProperty = DependencyProperty.Register("Target", GetType(Object), _
                                                        GetType(Common.Classes.BindingReflector), _
                                                        New FrameworkPropertyMetadata() With _
                                                            {
                                                                .BindsTwoWayByDefault = True, _
                                                                .DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged} _
                                                            )
    End Sub

    ''' <summary>
    ''' Collapsed, so the element takes no layout space and draws nothing while its bindings still
    ''' work.
    ''' </summary>
    Public Sub New()
        Me.Visibility = Visibility.Collapsed
    End Sub

End Class
End Namespace
