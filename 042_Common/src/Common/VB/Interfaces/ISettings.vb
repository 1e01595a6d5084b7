' Contract for reading and writing setting values addressed by section and property name.
Imports System.IO.IsolatedStorage

Namespace Common.VB.Interfaces
Public Interface ISettings

#Region "Functions"

    ''' <summary>
    ''' pDataType names the expected result type.
    ''' </summary>
    Function ReadSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pDataType As Type) As Object

    Sub WriteSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pValue As Object)

#End Region

End Interface
End Namespace
