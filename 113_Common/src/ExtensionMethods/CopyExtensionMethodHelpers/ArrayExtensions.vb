' Walks every element index of an array of any rank and calls an action with the array and the
' current index vector. ArrayTraverse holds that vector and advances it like an odometer, with
' dimension 0 changing fastest. ReferenceEqualityComparer treats two objects as equal only when
' they are the same instance.
Namespace ExtensionMethods.CopyExtensionMethodHelpers

' ReSharper disable once CheckNamespace
Friend Module ArrayExtensions
	' Based on Array.Clear in mscorlib
	<Runtime.CompilerServices.Extension()>
	Friend Sub ForEach(ByVal [array] As Array, ByVal action As Action(Of Array, Integer()))
		' The first action call happens before any Step, so an empty array has to return here.
		If [array].LongLength = 0 Then Return
		Dim walker = New ArrayTraverse([array])
		Do
			' The same Position array is passed on every call and then changed by Step, so a
			' caller that keeps it must copy it.
			action([array], walker.Position)
		Loop While walker.Step()
	End Sub
End Module

' ReSharper disable once CheckNamespace
Friend Class ArrayTraverse
	Public Position As Integer()
	Private maxLengths As Integer()
	
	Public Sub New(ByVal [array] As Array)
		Me.maxLengths = New Integer(([array].Rank - 1)) {}
		For i = 0 To [array].Rank - 1
			' The highest index in each dimension assumes zero-based bounds.
			Me.maxLengths(i) = [array].GetLength(i) - 1
		Next
		Position = New Integer(([array].Rank - 1)) {}
	End Sub
	
	Public Function [Step]() As Boolean
		For i = 0 To Me.Position.Length - 1
			' For a 2x3 array, maxLengths is {1,2}, so the positions run
			' {0,0},{1,0},{0,1},{1,1},{0,2},{1,2}, and then Step returns False.
			If Me.Position(i) < Me.maxLengths(i) Then
				Me.Position(i) += 1
				For j = 0 To i - 1
					Me.Position(j) = 0
				Next
				Return True
			End If
		Next
		Return False
	End Function
End Class

Friend Class ReferenceEqualityComparer
	Inherits EqualityComparer(Of [Object])
	
	Public Overrides Function Equals(ByVal x As [Object], ByVal y As [Object]) As Boolean
		Return [Object].ReferenceEquals(x, y)
	End Function
	Public Overrides Function GetHashCode(ByVal obj As [Object]) As Integer
		' Nothing gets hash 0, so null keys can be used without an exception.
		If obj Is Nothing Then Return 0
		Return obj.GetHashCode()
	End Function
End Class

End Namespace
