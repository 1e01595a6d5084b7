Namespace Common.VB.Interfaces

    ''' <summary>
    ''' To read back what WriteSetting stored, callers must pass the same section and property pair
    ''' and name the expected type on each call.
    ''' </summary>
    Public Interface ISettings

#Region "App Settings"

        ''' <summary>
        ''' Write the Setting Value to the APP File.
        ''' </summary>
        ''' <param name="pValue">New Setting Value.</param>
        Sub WriteSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pValue As Object)

        ''' <summary>
        ''' Read the Setting Value from the APP File.
        ''' </summary>
        ''' <param name="pDataType">Data Type of Setting Value: Object as a Long is better than Long as Long (the diff is Null and 0)</param>
        Function ReadSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pDataType As System.Type) As Object

#End Region

    End Interface

End Namespace
