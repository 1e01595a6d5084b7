''' <summary>
''' Holds a project number and a repair flag as two read-write properties over private fields, with
''' no checks; unset values stay Nothing and False.
''' </summary>
Public Class PrjCheckExist
    Private _PrjNr As String
    Private _Reparatur As Boolean

    Public Property PrjNr As String
        Get
            Return Me._PrjNr
        End Get
        Set(value As String)
            Me._PrjNr = value
        End Set
    End Property

    Public Property Reparatur As Boolean
        Get
            Return Me._Reparatur
        End Get
        Set(value As Boolean)
            Me._Reparatur = value
        End Set
    End Property

End Class
