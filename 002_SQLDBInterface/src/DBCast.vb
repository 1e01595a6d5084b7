''' <summary>
''' Database values (DBNull or Nothing allowed) converted to the types the schema check reads.
''' </summary>
Public Class DBCast

    Public Shared Function [CStr](pobjValue As Object) As String
        Return If(IsDBNull(pobjValue) OrElse pobjValue Is Nothing, Nothing, pobjValue.ToString())
    End Function

    Public Shared Function [CInt](pobjValue As Object) As Integer
        Return If(IsDBNull(pobjValue) OrElse pobjValue Is Nothing, 0, Convert.ToInt32(pobjValue))
    End Function

    Public Shared Function [CBool](pobjValue As Object) As Boolean
        Return Not (IsDBNull(pobjValue) OrElse pobjValue Is Nothing) AndAlso Convert.ToBoolean(pobjValue)
    End Function

    Public Shared Function [CDate](pobjValue As Object) As Date?
        Return If(IsDBNull(pobjValue) OrElse pobjValue Is Nothing, CType(Nothing, Date?), Convert.ToDateTime(pobjValue))
    End Function

End Class

''' <summary>
''' A view of the database: its name and the definition text after FROM (the database it reads).
''' </summary>
Public Class ViewInfo
    Public Property Name As String
    Public Property Database As String
End Class
