Namespace Data
    ''' <summary>
    ''' Converts a value read from the database; DBNull (or Nothing) gives the type's default, and no date for CDate.
    ''' </summary>
    Friend Class DbConvert

        Public Shared Function [CInt](pValue As Object) As Integer
            Return If(IsDBNull(pValue) OrElse pValue Is Nothing, 0, Convert.ToInt32(pValue))
        End Function

        Public Shared Function [CStr](pValue As Object) As String
            Return If(IsDBNull(pValue) OrElse pValue Is Nothing, "", Convert.ToString(pValue))
        End Function

        Public Shared Function [CBool](pValue As Object) As Boolean
            Return If(IsDBNull(pValue) OrElse pValue Is Nothing, False, Convert.ToBoolean(pValue))
        End Function

        Public Shared Function [CDate](pValue As Object) As Date?
            Return If(IsDBNull(pValue) OrElse pValue Is Nothing, CType(Nothing, Date?), Convert.ToDateTime(pValue))
        End Function

    End Class
End Namespace
