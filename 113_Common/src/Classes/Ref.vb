' Wraps one value in a shared, changeable holder, converting implicitly to the value and
' explicitly from it.
Namespace Classes
    Public Class Ref(Of T)

        Public Sub New()
        End Sub

        Public Sub New(ByVal pValue As T)
            Me.Value = pValue
        End Sub

        Public Property Value As T

        Public Overrides Function ToString() As String
            If Not Value Is Nothing Then
                Return Value.ToString()
            End If

            ' An unset value yields an empty string.
            Return ""
        End Function

        Public Shared Widening Operator CType(ByVal r As Ref(Of T)) As T
            Return r.Value
        End Operator

        Public Shared Narrowing Operator CType(ByVal r As T) As Ref(Of T)
            Return New Ref(Of T)(r)
        End Operator

    End Class
End Namespace
