' Keeps an invisible element that copies one value to another: when Source changes, its callback
' writes the new value into Target, which binds two-way by default. Binding Source to one place
' and Target to another pushes values across in one direction, since Target has no callback of its
' own.
Imports System.ComponentModel.Design
Imports System.Windows
Imports Common.VB.Classes

Namespace Common.VB.Classes

Class BindingReflector
	Inherits FrameworkElement
	Public Shared SourceProperty As DependencyProperty = _
		 DependencyProperty.Register("Source", GetType(Object) _
		 , GetType(BindingReflector) _
		 , New FrameworkPropertyMetadata() With _
		 {
			  .DefaultUpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged,
			  .BindsTwoWayByDefault = False,
			  .PropertyChangedCallback = AddressOf OnSourceChanged
		 })

	Public Shared TargetProperty As DependencyProperty = _
		 DependencyProperty.Register("Target", GetType(Object) _
		 , GetType(BindingReflector) _
		 , New FrameworkPropertyMetadata() With _
		 {
			  .BindsTwoWayByDefault = True,
			  .DefaultUpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged
		 })

	Public Property Source() As Object
		Get
			Return GetValue(SourceProperty)
		End Get
		Set(ByVal value As Object)
			SetValue(SourceProperty, value)
		End Set
	End Property

	Public Property Target() As Object
		Get
			Return GetValue(TargetProperty)
		End Get
		Set(ByVal value As Object)
			SetValue(TargetProperty, value)
		End Set
	End Property

	Private Shared Sub OnSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
		Dim item As BindingReflector = DirectCast(d, BindingReflector)
		' This is a reference comparison, read as (Source Is Target) = False, so the copy is
		' skipped only when Target already holds that exact object.
		If (item.Source Is item.Target = False) Then
			item.Target = item.Source
		End If
	End Sub

	Public Sub New()
		' Collapsed so the element takes no layout space and is not drawn.
		Visibility = Visibility.Collapsed
	End Sub
End Class

End Namespace
