Namespace ExtensionMethods
''' <summary>
'''   This extension method takes a <see cref = "IDictionary(Of String, Object)"/> and returns 
'''   object of type <see cref = "T"/>.
''' </summary>
''' <typeparam name="T">The type that <paramref name = "this" /> will be converted to.</typeparam>
''' <param name="this">
'''   A <see cref = "IDictionary(Of String, Object)" /> that contains the property information about 
'''   the object <see cref = "T"/>.
''' </param>
''' <returns>
'''   A new object of <see cref = "T"/> populated with the property values defined 
'''   in <paramref name = "this" />.
''' </returns>
''' <remarks>
'''   POCO = Plain Old CLR Object. This extension method is useful for generating POCO classes to 
'''   return to service layer consumers when dealing with a large number or variety of calculated 
'''   columns.
''' </remarks>
Public module DictionaryExtensions
	 <Runtime.CompilerServices.Extension()>
    Public Function ToClass(Of T As {Class, New})(this As IDictionary(Of String, Object)) As T
	Dim item = New T()
	Dim type = item.[GetType]()
	' An empty dictionary returns a new T with its default values.
	For Each kvp In this
		' The key must exactly match the name of a public property of T, case included. Otherwise
		' GetProperty returns Nothing and this line throws. The value must already be of the
		' property's type, because SetValue does not convert it.
		type.GetProperty(kvp.Key).SetValue(item, kvp.Value, Nothing)
	Next
	Return item
End Function

End Module
End Namespace
