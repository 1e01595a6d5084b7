' Offers two reflection-based copies. MapFrom turns a source's readable properties into a
' name-keyed dictionary, then writes matching, type-compatible values into the target's writable
' properties. Copy builds a deep clone: InternalCopy shallow-clones each object through
' MemberwiseClone, then CopyFields and RecursiveCopyBaseTypePrivateFields replace each
' non-primitive field, including private fields of base classes, with its own copy. A visited map
' shared through one Copy call keeps cycles finite and makes shared references point to one shared
' clone.
Imports System.Reflection
Imports Common.VB.ExtensionMethods.CopyExtensionMethodHelpers

Namespace Common.VB.ExtensionMethods
  ''' <summary>
  ''' Methoden zur Erweiterung des Object-Typs.
  ''' </summary>
  ''' <remarks>Pars inclusa 14.02.2019
  ''' - MapFrom
  ''' - Copy
  ''' - Copy
  ''' </remarks>
  Partial Public Module ObjectExtensions

    <Runtime.CompilerServices.Extension()>
    Public Sub MapFrom(Of TFrom, TTo)(ByVal this As TTo, pSource As TFrom, Optional bindingAttr As BindingFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
      ' Both steps use the same flags. With the default DeclaredOnly, inherited properties are
      ' left out, and source properties that have no writable namesake on the target are skipped.
      Dim dictionary = pSource.AsDictionary(bindingAttr)
      this.FromDictionary(dictionary, bindingAttr)
    End Sub

    Private Function IsPrimitive(ByVal type As Type) As Boolean
      If type = GetType(String) Then Return True
      ' Decimal, DateTime, enums and other structs are not primitive here, so they take the clone
      ' path instead.
      Return (type.IsValueType And type.IsPrimitive)
    End Function

    Private Sub CopyFields(ByVal originalObject As Object, ByVal visited As IDictionary(Of Object, Object), ByVal cloneObject As Object, ByVal typeToReflect As Type, Optional ByVal bindingFlags__1 As BindingFlags = (BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy), Optional ByVal filter As Func(Of FieldInfo, Boolean) = Nothing)
      For Each fieldInfo As FieldInfo In typeToReflect.GetFields(bindingFlags__1)

        If filter IsNot Nothing AndAlso filter(fieldInfo) = False Then Continue For
        ' MemberwiseClone has already copied primitive and string fields, so only the remaining
        ' fields need replacing.
        If IsPrimitive(fieldInfo.FieldType) Then Continue For
        Dim originalFieldValue = fieldInfo.GetValue(originalObject)
        Dim clonedFieldValue = InternalCopy(originalFieldValue, visited)
        fieldInfo.SetValue(cloneObject, clonedFieldValue)
      Next
    End Sub

    Private Function InternalCopy(ByVal originalObject As Object, ByVal visited As IDictionary(Of Object, Object)) As Object
      If originalObject Is Nothing Then Return Nothing
      Dim typeToReflect As Type = originalObject.[GetType]()
      If IsPrimitive(typeToReflect) Then Return originalObject
      If visited.ContainsKey(originalObject) Then Return visited(originalObject)
      ' Delegate fields, such as event handler lists, come back as Nothing in the clone.
      If GetType([Delegate]).IsAssignableFrom(typeToReflect) Then Return Nothing
      Dim cloneObject = CloneMethod.Invoke(originalObject, Nothing)
      ' The clone is registered before its fields are walked, so a cycle back to this object
      ' returns the clone under construction instead of recursing forever.
      visited.Add(originalObject, cloneObject)

      If typeToReflect.IsArray Then
        Dim arrayType = typeToReflect.GetElementType()
        If IsPrimitive(arrayType) = False Then
          Dim clonedArray = DirectCast(cloneObject, Array)

          ' The shallow clone still holds the original elements, so each one is replaced by its
          ' own copy at every index, for an array of any rank.
          clonedArray.ForEach(Sub(array, indices) array.SetValue(InternalCopy(clonedArray.GetValue(indices), visited), indices))
        End If
      End If

      CopyFields(originalObject, visited, cloneObject, typeToReflect)
      ' GetFields does not return private fields declared on base classes, so these are copied by
      ' walking up the base types, deepest first.
      RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect)
      Return cloneObject
    End Function

    <Runtime.CompilerServices.Extension()>
    Function Copy(ByVal originalObject As Object) As Object
      ' A fresh identity-keyed map is made for each call, so two distinct objects that compare
      ' Equal still get separate clones.
      Return InternalCopy(originalObject, New Dictionary(Of Object, Object)(New ReferenceEqualityComparer()))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Copy(Of T)(ByVal original As T) As T

      Return DirectCast(Copy(DirectCast(original, Object)), T)
    End Function

    ''' <summary>
    ''' MemberwiseClone is protected, so it is fetched once by reflection and then invoked on any
    ''' object.
    ''' </summary>
    Private ReadOnly CloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic)

    Private Sub RecursiveCopyBaseTypePrivateFields(ByVal originalObject As Object, ByVal visited As IDictionary(Of Object, Object), ByVal cloneObject As Object, ByVal typeToReflect As Type)
      If typeToReflect.BaseType IsNot Nothing Then
        RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect.BaseType)
        CopyFields(originalObject, visited, cloneObject, typeToReflect.BaseType, BindingFlags.NonPublic Or BindingFlags.Instance, Function(info) info.IsPrivate)
      End If
    End Sub
  End Module
End Namespace
