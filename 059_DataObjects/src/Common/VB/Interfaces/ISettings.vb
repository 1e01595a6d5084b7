' Abstracts settings storage addressed by section and property name, returning values converted to
' a requested type.
Namespace Common.VB.Interfaces

    Public Interface ISettings

        Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object

        Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)

    End Interface

End Namespace
