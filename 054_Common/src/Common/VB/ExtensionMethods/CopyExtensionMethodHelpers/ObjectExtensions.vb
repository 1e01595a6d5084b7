' Provides reflection-based deep copying of object graphs and name-based property copying between
' objects. Copy clones the root with MemberwiseClone and registers it in a visited map keyed by
' reference identity. It then replaces every non-primitive field, array element and private
' base-class field with its own recursive copy, so shared references and cycles stay shared and
' cyclic in the copy. Arrays of any rank are walked with ArrayTraverse, which steps through every
' index like an odometer. AsDictionary reads readable properties into a case-insensitive
' dictionary, FromDictionary writes values into writable properties of matching name, and MapFrom
' chains the two.
Option Strict On

Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Common.VB.ExtensionMethods.CopyExtensionMethodHelpers
	Module ArrayExtensions
		''' <summary>
		''' Calls the action once for each index tuple of an array of any rank; an empty array
		''' returns at once, because the walker's starting position of all zeros would not be a
		''' valid index.
		''' </summary>
		<Extension()>
		Friend Sub ForEach(array As Array, action As Action(Of Array, Integer()))
			If array.LongLength = 0 Then Return

			Dim walker As ArrayTraverse = New ArrayTraverse(array)

			' A post-tested loop, so the all-zero position is handled before the first Step.
			Do
				action(array, walker.Position)
			Loop While walker.Step()
		End Sub
	End Module

	Friend Class ArrayTraverse

		Public Position As Integer()

		''' <summary>
		''' Highest valid index per dimension; Position starts as all zeros.
		''' </summary>
		Private maxLengths As Integer()

		Public Sub New(array As Array)
			Me.maxLengths = New Integer(array.Rank - 1) {}
			For i As Integer = 0 To array.Rank - 1
				Me.maxLengths(i) = array.GetLength(i) - 1
			Next

			Me.Position = New Integer(array.Rank - 1) {}
		End Sub

		''' <summary>
		''' Advances Position like an odometer, with dimension 0 turning fastest: the first
		''' dimension below its maximum is raised and every lower one is reset to 0, and False means
		''' all positions have been visited. For a 2 by 3 array the maxima are {1,2} and the order
		''' is (0,0), (1,0), (0,1), (1,1), (0,2), (1,2).
		''' </summary>
		Public Function [Step]() As Boolean
			For i As Integer = 0 To Me.Position.Length - 1
				If Me.Position(i) < Me.maxLengths(i) Then
					Me.Position(i) += 1
					For j As Integer = 0 To i - 1
						Me.Position(j) = 0
					Next
					Return True
				End If
			Next
			Return False
		End Function
	End Class

	''' <summary>
	''' Compares by reference only, so two distinct objects that report themselves as equal still
	''' get separate entries in the visited map.
	''' </summary>
	Friend Class ReferenceEqualityComparer
		Inherits EqualityComparer(Of Object)

		Public Overloads Overrides Function Equals(x As Object, y As Object) As Boolean
			Return x Is y
		End Function

		Public Overloads Overrides Function GetHashCode(obj As Object) As Integer
			If obj Is Nothing Then Return 0

			Return obj.GetHashCode()
		End Function
	End Class

End Namespace

Namespace Common.VB.ExtensionMethods
Public Module ObjectExtensions

	''' <summary>
	''' MemberwiseClone is protected on Object, so it is fetched once by reflection and used to make
	''' a shallow copy of any object, arrays included.
	''' </summary>
	Private ReadOnly CloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.[Instance] Or BindingFlags.NonPublic)

	''' <summary>
	''' Returns a dictionary containing the key/value-pairs of the object.
	''' </summary>
	''' <returns></returns>
	<Extension()> _
	Public Function AsDictionary(Of T)(ByVal this As T, Optional bindingAttr As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly) As Dictionary(Of String, Object)
		' Keys are the property names of the static type T, not of the runtime type, and the
		' default DeclaredOnly flag leaves out inherited properties; because the comparer ignores
		' case, two names that differ only in case make ToDictionary throw.
		Return (From propInfo In GetType(T).GetProperties(bindingAttr) Where propInfo.CanRead Select propInfo).ToDictionary(Of String, Object)(Function(propInfo) propInfo.Name, Function(propInfo) propInfo.GetValue(this, Nothing), StringComparer.InvariantCultureIgnoreCase)
	End Function

	''' <summary>
	''' Assign the corresponding values from the dictionary key/values to all writable properties to the object.
	''' </summary>
	''' <returns></returns>
	<Extension()> _
	Public Sub FromDictionary(Of T)(ByVal this As T, ByVal pdicSource As Dictionary(Of String, Object), Optional bindingAttr As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
		Dim targetProperties = GetType(T).GetProperties(bindingAttr).Where(Function(pi) pi.CanWrite).ToArray()

		For Each kvpSource In pdicSource
			Dim kvp = kvpSource  ' Geht nur, wenn die Variable beim Eintritt in den Scope, der gleiche bleibt.
			' Keys are matched to property names ignoring case; a key with no writable property of
			' that name is skipped.
			Dim targetProperty = targetProperties.FirstOrDefault(Function(pi) String.Equals(pi.Name, kvp.Key, StringComparison.InvariantCultureIgnoreCase))
			If Not IsNothing(targetProperty) Then
				If IsNothing(kvp.Value) Then
					targetProperty.SetValue(this, kvp.Value, Nothing)

				Else
					' A value is written if its type equals the property type or the property's
					' underlying nullable type, is assignable to it, or has a converter that can
					' convert to it; any other value is skipped without an error.
					If kvp.Value.GetType() = targetProperty.PropertyType OrElse
																(Not IsNothing(Nullable.GetUnderlyingType(targetProperty.PropertyType)) AndAlso kvp.Value.GetType() = Nullable.GetUnderlyingType(targetProperty.PropertyType)) OrElse
																targetProperty.PropertyType.IsAssignableFrom(kvp.Value.GetType()) OrElse
																ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(targetProperty.PropertyType) Then
						Dim val = kvp.Value
						' The converter decides whether conversion is allowed. Convert.ChangeType
						' performs it, or the converter itself for a value that is not IConvertible.
						If targetProperty.PropertyType <> kvp.Value.GetType() And ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(targetProperty.PropertyType) Then
							val = If(TypeOf val Is IConvertible, Convert.ChangeType(val, targetProperty.PropertyType), ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).ConvertTo(val, targetProperty.PropertyType))
						End If
						targetProperty.SetValue(this, val, Nothing)
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Assign the corresponding values from the dictionary key/values to all writable properties to the object.
	''' </summary>
	''' <returns></returns>
	<Extension()> _
	Public Sub MapFrom(Of TFrom, TTo)(ByVal this As TTo, ByVal pSource As TFrom, Optional bindingAttr As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
		' The source is read with the same binding flags the target is written with, so by default
		' only properties declared directly on TFrom and TTo take part.
		Dim dicProps = pSource.AsDictionary(bindingAttr)

		this.FromDictionary(dicProps, bindingAttr)
	End Sub

	<Extension()>
	Public Function Copy(originalObject As Object) As Object
		' Each top-level call gets a fresh visited map, so separate Copy calls share no clones.
		Return InternalCopy(originalObject, New Dictionary(Of Object, Object)(New CopyExtensionMethodHelpers.ReferenceEqualityComparer()))
	End Function

	<Extension()>
	Public Function Copy(Of T)(original As T) As T
		Return DirectCast(Copy(CObj(original)), T)
	End Function

	<Extension()>
	Private Sub CopyFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type, Optional fieldBindingFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.[Public] Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy, Optional filter As Func(Of FieldInfo, Boolean) = Nothing)
		For Each fieldInfo In typeToReflect.GetFields(fieldBindingFlags)
			' A filter is passed only for base types, where it keeps just the private fields.
			If filter IsNot Nothing AndAlso Not filter(fieldInfo) Then Continue For

			' Strings and primitive fields already hold their values after MemberwiseClone, so
			' they are left as copied.
			If IsPrimitive(fieldInfo.FieldType) Then Continue For

			Dim originalFieldValue As Object = fieldInfo.GetValue(originalObject)
			Dim clonedFieldValue As Object = InternalCopy(originalFieldValue, visited)
			fieldInfo.SetValue(cloneObject, clonedFieldValue)
		Next
	End Sub

	<Extension()>
	Private Function InternalCopy(originalObject As Object, visited As IDictionary(Of Object, Object)) As Object
		If originalObject Is Nothing Then Return Nothing

		Dim typeToReflect = originalObject.GetType()
		If IsPrimitive(typeToReflect) Then Return originalObject
		' An object seen before returns its existing clone, which keeps shared references shared
		' in the copy.
		If visited.ContainsKey(originalObject) Then Return visited(originalObject)
		' Delegates are not copied; a field holding one, such as an event handler, becomes Nothing
		' in the clone.
		If GetType([Delegate]).IsAssignableFrom(typeToReflect) Then Return Nothing

		Dim cloneObject As Object = CloneMethod.Invoke(originalObject, Nothing)
		' The object is registered before its elements and fields are copied, so a reference back
		' to it returns the clone instead of recursing without end.
		visited.Add(originalObject, cloneObject)
		If typeToReflect.IsArray Then
			Dim arrayType As Type = typeToReflect.GetElementType()
			If IsPrimitive(arrayType) = False Then
				Dim clonedArray As Array = DirectCast(cloneObject, Array)
				' After MemberwiseClone the clone still holds the original's element references,
				' so each element is read from the clone and replaced by its own deep copy.
				CopyExtensionMethodHelpers.ArrayExtensions.ForEach(clonedArray, Sub(array, indices) array.SetValue(InternalCopy(clonedArray.GetValue(indices), visited), indices))
			End If

		End If
		CopyFields(originalObject, visited, cloneObject, typeToReflect)
		' GetFields on the runtime type does not return private fields declared in base classes,
		' so those are copied in a separate pass.
		RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect)
		Return cloneObject
	End Function

	<Extension()>
	Private Function IsPrimitive([type] As Type) As Boolean
		If [type] Is GetType(String) Then Return True
		' Only the built-in primitive types count here, so structs, enums, Decimal and DateTime
		' are boxed and deep-copied like other objects.
		Return [type].IsValueType And [type].IsPrimitive
	End Function

	<Extension()>
	Private Sub RecursiveCopyBaseTypePrivateFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type)
		If typeToReflect.BaseType IsNot Nothing Then
			' The deepest base type is handled first, then each level on the way back up to the
			' direct base of the runtime type.
			RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect.BaseType)
			CopyFields(originalObject, visited, cloneObject, typeToReflect.BaseType, BindingFlags.Instance Or BindingFlags.NonPublic, Function(info) info.IsPrivate)
		End If
	End Sub

End Module
End Namespace
