Namespace Common.VB.Classes

	''' <summary>
	''' View model base with IDataErrorInfo: the derived class names the errors of a property (or, for an empty name,
	''' of the whole object) in Validation; they are reported only once ValidationEnabled is set.
	''' </summary>
	Public MustInherit Class ValidationBase
		Inherits PropertyChangedBase
		Implements System.ComponentModel.IDataErrorInfo

		Public Property ValidationEnabled As Boolean

		Public MustOverride Function Validation(pstrPropertyName As String) As String

		Public ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
			Get
				Return If(ValidationEnabled, Validation(String.Empty), String.Empty)
			End Get
		End Property

		Default Public ReadOnly Property Item(pstrPropertyName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
			Get
				Return If(ValidationEnabled, Validation(pstrPropertyName), String.Empty)
			End Get
		End Property

	End Class

End Namespace
