' Contract for reading and writing typed values addressed by a section and property name.
Option Strict On

Namespace Common.Interfaces
Public Interface ISettings
	Function ReadSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pDataType As Type) As Object
	Sub WriteSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pValue As Object)
End Interface
End Namespace
