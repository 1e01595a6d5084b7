' Reflection helpers for copying object state. AsDictionary reads properties into a
' case-insensitive name/value dictionary, FromDictionary writes matching entries back into
' writable properties with type conversion, and MapFrom chains the two to copy same-named
' properties between unrelated types. Copy makes a deep clone: it shallow-clones each object with
' MemberwiseClone, then replaces reference-typed fields and array elements with their own copies.
' A reference-identity map of already visited originals keeps shared references shared and stops
' cycles from recursing forever.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Common.VB.ExtensionMethods.CopyExtensionMethodHelpers

Namespace Common.VB.ExtensionMethods
#Disable Warning IDE1006 ' Benennungsstile
    ''' <summary>
    ''' Contains various extension methods used to copy objects, recursively. See <a href="http://stackoverflow.com/questions/78536/cloning-objects-in-c-sharp">
    ''' Cloning objects in C#
    ''' </a>.
    ''' </summary>
    Public Module ObjectExtensions


        ''' <summary>
        ''' MemberwiseClone is protected, so it is fetched once through reflection and invoked on
        ''' arbitrary objects.
        ''' </summary>
        Private ReadOnly CloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic)

        ''' <summary>
        ''' Uses the static type T, not the runtime type, so properties that only a derived class
        ''' declares are not read, and by default inherited ones are not read either. Indexed
        ''' properties are excluded because they cannot be read without arguments. Two property
        ''' names that differ only by case would collide in the case-insensitive dictionary.
        ''' </summary>
        <Extension()>
        Public Function AsDictionary(Of T)(this As T, Optional bindingAttr As BindingFlags = BindingFlags.[Public] Or BindingFlags.Instance Or BindingFlags.DeclaredOnly) As Dictionary(Of String, Object)
            Return GetType(T) _
                   .GetProperties(bindingAttr) _
                   .Where(Function(propInfo) propInfo.CanRead AndAlso propInfo.GetIndexParameters().Length = 0) _
                   .ToDictionary(Of String, Object)(Function(propInfo) propInfo.Name,
                                                    Function(propInfo) propInfo.GetValue(this, Nothing),
                                                    StringComparer.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Keys are matched to writable properties of T without regard to case, and keys with no
        ''' match are ignored. An entry is written when its value's type equals the property type,
        ''' is the underlying type of a Nullable property type, is assignable to it, or has a
        ''' TypeDescriptor converter that reports it can convert to it; otherwise the entry is
        ''' silently skipped. A null value is always passed straight to SetValue.
        ''' </summary>
        <Extension()> _
Public Sub FromDictionary(Of T)(this As T, pdicSource As Dictionary(Of String, Object), Optional bindingAttr As BindingFlags = BindingFlags.[Public] Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            Dim properties As PropertyInfo() = GetType(T).GetProperties(bindingAttr)
            Dim pis As PropertyInfo() = properties _
                    .Where(Function(pi) pi.CanWrite) _
                    .ToArray()

            Dim propInfo As PropertyInfo
            For Each kvp As KeyValuePair(Of String, Object) In pdicSource
                propInfo = pis.FirstOrDefault(Function(pi) String.Equals(pi.Name, kvp.Key, StringComparison.OrdinalIgnoreCase))
                If IsNothing(propInfo) Then Continue For
                If IsNothing(kvp.Value) Then
                    propInfo.SetValue(this, kvp.Value, Nothing)
                ElseIf Not (kvp.Value.GetType() IsNot propInfo.PropertyType AndAlso (IsNothing(Nullable.GetUnderlyingType(propInfo.PropertyType)) OrElse kvp.Value.GetType() IsNot Nullable.GetUnderlyingType(propInfo.PropertyType)) AndAlso Not propInfo.PropertyType.IsAssignableFrom(kvp.Value.GetType())) OrElse System.ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(propInfo.PropertyType) Then
                    Dim value = kvp.Value
                    ' Conversion happens only when the types differ and the converter supports it;
                    ' IConvertible values go through Convert.ChangeType, all others through the
                    ' converter's ConvertTo.
                    If propInfo.PropertyType IsNot kvp.Value.GetType() And System.ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(propInfo.PropertyType) Then
                        value = If(TypeOf value Is IConvertible, Convert.ChangeType(value, propInfo.PropertyType), System.ComponentModel.TypeDescriptor.GetConverter(kvp.Value.GetType()).ConvertTo(value, propInfo.PropertyType))
                    End If
                    propInfo.SetValue(this, value, Nothing)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Both sides use the same binding flags, so each source property reaches a target property
        ''' with the same name regardless of case, and only if that target is writable and the value
        ''' passes FromDictionary's type check.
        ''' </summary>
        <Extension()>
        Public Sub MapFrom(Of TFrom, TTo)(this As TTo, pSource As TFrom, Optional bindingAttr As BindingFlags = BindingFlags.[Public] Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            Dim dicSource As Dictionary(Of String, Object) = AsDictionary(Of TFrom)(pSource, bindingAttr)
            FromDictionary(Of TTo)(this, dicSource, bindingAttr)
        End Sub

        ''' <summary>
        ''' Each call starts a fresh visited map, so shared identity is kept only within the graph
        ''' copied by that one call.
        ''' </summary>
        Public Function Copy(originalObject As Object) As Object
            Return InternalCopy(originalObject, New Dictionary(Of Object, Object)(New ReferenceEqualityComparer()))
        End Function
        <Extension()>
        Public Function Copy(Of T)(original As T) As T
            Return CType(Copy(CObj(original)), T)
        End Function

        ''' <summary>
        ''' Fields of primitive or String type are skipped because MemberwiseClone has already
        ''' copied them and strings are immutable. Every other field in the clone is overwritten
        ''' with a deep copy of the original's value. The filter lets the base-type pass limit the
        ''' fields to private ones.
        ''' </summary>
        Private Sub CopyFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type, Optional bindingFlags__1 As BindingFlags = BindingFlags.FlattenHierarchy Or BindingFlags.[Public] Or BindingFlags.NonPublic Or BindingFlags.Instance, Optional filter As Func(Of FieldInfo, Boolean) = Nothing)
            For Each fieldInfo As FieldInfo In typeToReflect.GetFields(bindingFlags__1)
                If filter IsNot Nothing AndAlso Not filter(fieldInfo) Then
                    Continue For
                End If
                If IsPrimitive(fieldInfo.FieldType) Then
                    Continue For
                End If
                Dim originalFieldValue As Object = fieldInfo.GetValue(originalObject)
                Dim clonedFieldValue As Object = InternalCopy(originalFieldValue, visited)
                fieldInfo.SetValue(cloneObject, clonedFieldValue)
            Next
        End Sub

        ''' <summary>
        ''' Checks run in order: null, primitive or String values returned as they are, objects
        ''' already visited mapped to their existing clone, and delegates turned into Nothing, so a
        ''' delegate field ends up empty in the copy.
        ''' </summary>
        Private Function InternalCopy(originalObject As Object, visited As IDictionary(Of Object, Object)) As Object
            If originalObject Is Nothing Then
                Return Nothing
            End If
            Dim typeToReflect As Type = originalObject.GetType()
            If IsPrimitive(typeToReflect) Then
                Return originalObject
            End If
            If visited.ContainsKey(originalObject) Then
                Return visited(originalObject)
            End If
            If GetType([Delegate]).IsAssignableFrom(typeToReflect) Then
                Return Nothing
            End If
            Dim cloneObject As Object = CloneMethod.Invoke(originalObject, Nothing)
            ' Registered before the elements and fields are walked, so a reference back to this
            ' object gets the clone instead of recursing endlessly.
            visited.Add(originalObject, cloneObject)
            ' MemberwiseClone of an array is a shallow copy, so non-primitive elements still point
            ' at the original objects and are replaced one by one here.
            If typeToReflect.IsArray Then
                Dim arrayType As Type = typeToReflect.GetElementType()
                If Not IsPrimitive(arrayType) Then
                    Dim clonedArray As Array = CType(cloneObject, Array)
                    ' Reads from the clone, which at this point still holds the original element
                    ' references, and writes their deep copies back in place.
                    clonedArray.ForEach(Sub(array, indices) array.SetValue(InternalCopy(clonedArray.GetValue(indices), visited), indices))
                End If
            End If
            CopyFields(originalObject, visited, cloneObject, typeToReflect)
            RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect)
            Return cloneObject
        End Function

        ''' <summary>
        ''' Only String and the CLR primitive types such as Integer, Double, Boolean and Char count
        ''' here; Decimal, DateTime, enums and other structs are not primitive and go through the
        ''' cloning path.
        ''' </summary>
        Private Function IsPrimitive([type] As Type) As Boolean
            If [type] Is GetType(String) Then
                Return True
            End If
            Return [type].IsValueType And [type].IsPrimitive
        End Function

        ''' <summary>
        ''' Recurses to the root type first and then copies each base type's own private fields,
        ''' because GetFields on a derived type does not return private fields declared in its base
        ''' classes.
        ''' </summary>
        Private Sub RecursiveCopyBaseTypePrivateFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type)
            If typeToReflect.BaseType IsNot Nothing Then
                RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect.BaseType)
                CopyFields(originalObject, visited, cloneObject, typeToReflect.BaseType, BindingFlags.NonPublic Or BindingFlags.Instance, Function(info) info.IsPrivate)
            End If
        End Sub

    End Module

End Namespace

Namespace Common.VB.ExtensionMethods.CopyExtensionMethodHelpers
#Enable Warning IDE1006 ' Benennungsstile

    ''' <summary>
    ''' Provides a method for performing an operation on each item in an array.
    ''' </summary>
    Module ArrayExtensions
        ''' <summary>
        ''' Performs the specified action on each element of the <see cref="Array"/>.
        ''' Note: This method uses the same iteration order as <see cref="Array.CopyTo(Array,Int32)"/>.
        ''' </summary>
        ''' <param name="array">The <see cref="Array"/> to iterate over.</param>
        ''' <param name="action">The action to perform on each element of the array. Receives the <see cref="Array"/> and the current position as parameters.</param>
        <System.Runtime.CompilerServices.Extension()> _
        Friend Sub ForEach(array As Array, action As Action(Of Array, Int32()))
            ' Traversal always visits the all-zero position first, so an empty array must return
            ' before it.
            If array.LongLength = 0 Then
                Return
            End If
            ' Position is a single array changed in place by Step, so the action must not keep a
            ' reference to it between calls.
            Dim walker As New ArrayTraverse(array)
            Do
                action(array, walker.Position)
            Loop While walker.[Step]()
        End Sub
    End Module

    ''' <summary>
    ''' Enables the iteration over an <see cref="Array"/>, while keeping track of the current position.
    ''' </summary>
    Friend Class ArrayTraverse
        ''' <summary>
        ''' Current index in each dimension; it starts at all zeros.
        ''' </summary>
        Public Position As Integer()
        ''' <summary>
        ''' Highest index per dimension, counting from 0.
        ''' </summary>
        Private maxLengths As Integer()

        Public Sub New(array As Array)
            maxLengths = New Integer(array.Rank - 1) {}
            For i As Integer = 0 To array.Rank - 1
                maxLengths(i) = array.GetLength(i) - 1
            Next
            Position = New Integer(array.Rank - 1) {}
        End Sub

        ''' <summary>
        ''' Advances like an odometer, lowest dimension first, and resets the lower dimensions after
        ''' a carry. For a 2-by-3 array the order is (0,0), (1,0), (0,1), (1,1), (0,2), (1,2), and
        ''' then it returns False.
        ''' </summary>
        Public Function [Step]() As Boolean
            For i As Integer = 0 To Position.Length - 1
                If Position(i) < maxLengths(i) Then
                    Position(i) += 1
                    For j As Integer = 0 To i - 1
                        Position(j) = 0
                    Next
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Compares object references by identity.
    ''' </summary>
    Class ReferenceEqualityComparer
        Inherits EqualityComparer(Of Object)
        ''' <summary>
        ''' Identity equality keeps distinct objects apart in the visited map even when their types
        ''' override Equals to compare values.
        ''' </summary>
        Public Overrides Function Equals(x As Object, y As Object) As Boolean
            Return ReferenceEquals(x, y)
        End Function
        Public Overrides Function GetHashCode(obj As Object) As Integer
            If obj Is Nothing Then
                Return 0
            End If
            Return obj.GetHashCode()
        End Function
    End Class
End Namespace
