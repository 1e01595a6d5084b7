' Chooses a style by converting the item through ConditionConverter and returning the Style of the
' first rule whose Value equals the result, otherwise the base selector's default.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class ConditionalStyleSelector
	Inherits StyleSelector
	Private _Rules As List(Of ConditionalStyleRule)
	Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
		' ConditionConverter must be assigned before any style is selected; target type, parameter
		' and culture are all passed as Nothing.
		Dim sourceValue As Object = ConditionConverter.Convert(item, Nothing, Nothing, Nothing)
		For Each conditionalRule As ConditionalStyleRule In Rules
			' Object.Equals compares boxed values by type and value, so Integer 1 does not match
			' Long 1, while two Nothing values do match.
			If Object.Equals(conditionalRule.Value, sourceValue) Then
				Return conditionalRule.Style
			End If
		Next conditionalRule
		Return MyBase.SelectStyle(item, container)
	End Function
	Public ReadOnly Property Rules() As List(Of ConditionalStyleRule)
		Get
			' Created on first access, so rules can be added to the collection without assigning
			' it first.
			If _Rules Is Nothing Then
				_Rules = New List(Of ConditionalStyleRule)()
			End If
			Return _Rules
		End Get
	End Property
	Private _ConditionConverter As IValueConverter
	Public Property ConditionConverter() As IValueConverter
		Get
			Return _ConditionConverter
		End Get
		Set
			_ConditionConverter = value
		End Set
	End Property
End Class
