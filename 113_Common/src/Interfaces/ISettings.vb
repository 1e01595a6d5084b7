' Reads and writes named settings grouped by an optional section, returned as Object for the
' caller to cast.
Namespace Interfaces

    Public Interface ISettings
        Function ReadSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pDataType As System.Type) As Object
        Sub WriteSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pValue As Object)
    End Interface

End Namespace
