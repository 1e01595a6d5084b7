' Settings are keyed by section and property; reads take the expected Type and return an Object to
' cast.
Namespace Common.VB.Interfaces
    Public Interface ISettings
        Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object
        Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)
    End Interface
End Namespace
