' Reads and writes settings as objects, addressed by section and property name, with the caller
' naming the wanted type.
Namespace Common.VB.Interfaces

    Public Interface ISettings

        Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object

        Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)

    End Interface

End Namespace
