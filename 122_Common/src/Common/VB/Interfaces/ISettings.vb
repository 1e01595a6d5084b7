' Settings store addressed by section and property, where reads take the expected Type and return
' Object.
Namespace Common.VB.Interfaces

    Public Interface ISettings

        Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object
        Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)

    End Interface

End Namespace
