' An invisible FrameworkElement that copies each new Source value into Target, letting one binding
' feed another. Source binds one-way by default, while Target binds two-way with PropertyChanged
' as its trigger, so a copied value reaches Target's bound source immediately. Both properties are
' registered in the shared constructor, and nothing is copied back from Target to Source.
Imports System.Windows
Imports System.Windows.Data

Namespace Common.VB.Classes
    Class BindingReflector : Inherits FrameworkElement

        ''' <summary>
        ''' Both properties are assigned once, in the shared constructor, before any instance
        ''' exists.
        ''' </summary>
        Public Shared SourceProperty As DependencyProperty
        Public Shared TargetProperty As DependencyProperty

        Shared Sub New()
            Dim metaSource As FrameworkPropertyMetadata = New FrameworkPropertyMetadata()
            metaSource.DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            ' Source does not bind two-way by default; Target does, so the value it receives
            ' reaches its bound source.
            metaSource.BindsTwoWayByDefault = False
            metaSource.PropertyChangedCallback = New PropertyChangedCallback(AddressOf OnSourceChanged)
            SourceProperty = DependencyProperty.Register("Source",
                                                         GetType(Object),
                                                         GetType(BindingReflector),
                                                         metaSource)
            Dim metaTarget As FrameworkPropertyMetadata = New FrameworkPropertyMetadata()
            metaTarget.DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            metaTarget.BindsTwoWayByDefault = True
            TargetProperty = DependencyProperty.Register("Target", GetType(Object), GetType(BindingReflector), metaTarget)
        End Sub

        Public Property Source As Object
            Get
                Return GetValue(SourceProperty)
            End Get
            Set(value As Object)
                SetValue(SourceProperty, value)
            End Set
        End Property

        Public Property Target As Object
            Get
                Return GetValue(TargetProperty)
            End Get
            Set(value As Object)
                SetValue(TargetProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Runs for every Source change. The IsNot reference test skips the copy when both already
        ''' hold the same object. For boxed value types, such as two separate Integer 5 values, the
        ''' references differ, so Target is assigned anyway.
        ''' </summary>
        Private Shared Sub OnSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim thiz As BindingReflector = CType(d, BindingReflector)
            If thiz.Source IsNot thiz.Target Then
                thiz.Target = thiz.Source
            End If
        End Sub

        Sub New()
            ' prevents "Cannot save XAML markup inside Freezable when it is inside of a Freezable" error
            Me.Visibility = Visibility.Collapsed
        End Sub

    End Class
End Namespace
