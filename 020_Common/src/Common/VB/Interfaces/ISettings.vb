' Declares setting reads and writes keyed by section and property, with reads typed by a requested
' Type.
Namespace Common.VB.Interfaces
	Public Interface ISettings
		Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object
		Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)
	End Interface
End Namespace
