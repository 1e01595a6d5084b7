' Declares reads and writes of settings addressed by section and property name; a read also takes
' the expected type.
Namespace Common.VB.Interfaces
    Public Interface ISettings
        Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object
        Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)
    End Interface
End Namespace
