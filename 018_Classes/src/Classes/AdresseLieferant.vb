' Holds a supplier address as five independent strings (name, NKZ, place, postcode and street),
' each read and written through a plain property with no checking or trimming.
Namespace Classes
    Public Class AdresseLieferant
        ''' <summary>
        ''' These fields start as Nothing, and the setters store any length, unlike the Lieferant
        ''' setters in BuchungenLieferanten, which cut such values to 50, 3, 5 and 50 characters.
        ''' </summary>
        Private _Name1 As String
        Private _NKZ As String
        Private _Ort As String
        Private _PLZ1 As String
        Private _Straße As String

        Public Property Name1 As String
            Get
                Return _Name1
            End Get
            Set(value As String)
                _Name1 = value
            End Set
        End Property

        Public Property NKZ As String
            Get
                Return _NKZ
            End Get
            Set(value As String)
                _NKZ = value
            End Set
        End Property

        Public Property Ort As String
            Get
                Return _Ort
            End Get
            Set(value As String)
                _Ort = value
            End Set
        End Property

        Public Property PLZ1 As String
            Get
                Return _PLZ1
            End Get
            Set(value As String)
                _PLZ1 = value
            End Set
        End Property

        Public Property Straße As String
            Get
                Return _Straße
            End Get
            Set(value As String)
                _Straße = value
            End Set
        End Property

    End Class
End Namespace
