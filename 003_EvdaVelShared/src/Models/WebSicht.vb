' Holds one record identified by FirmenNr, ID_Sicht and KundeNr, with creation and edit audit
' fields and a set of integer columns. The four string properties coalesce Nothing to an empty
' string and truncate to their MaxLen constants with Left; everything else is a plain
' auto-property with a default.
Namespace Models
Public Class WebSicht
    Public Property AngelegtWann As DateTime? = Nothing
    Public Const AngelegtWerMaxLen = 50
    Private _AngelegtWer As String = ""
    Public Property AngelegtWer As String
        Get
            Return _AngelegtWer
        End Get
        Set(value As String)
            _AngelegtWer = Left(If(value, ""), AngelegtWerMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Firmen is an Integer separate from FirmenNr and Firmenname; it starts at 0.
    ''' </summary>
    Public Property Firmen As Integer = 0
    Private _Firmenname As String = ""
    Public Property Firmenname As String
        Get
            Return _Firmenname
        End Get
        Set(value As String)
            _Firmenname = Left(If(value, ""), FirmennameMaxLen)
        End Set
    End Property
    Public Const FirmennameMaxLen = 50
    Public Property BearbeitetWann As DateTime? = Nothing
    Public Const BearbeitetWerMaxLen = 50
    Private _BearbeitetWer As String = ""
    Public Property BearbeitetWer As String
        Get
            Return _BearbeitetWer
        End Get
        Set(value As String)
            _BearbeitetWer = Left(If(value, ""), BearbeitetWerMaxLen)
        End Set
    End Property
    Public Property FirmenNr As Integer = 0
    Public Property ID_Sicht As Integer = 0
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Public Const KundeNrMaxLen = 10


    ''' <summary>
    ''' These integer properties all start at 0 and accept any Integer value, since this class
    ''' applies no validation or mapping.
    ''' </summary>
    Public Property Lagerd As Integer = 0
    Public Property Mitarb As Integer = 0
    Public Property Nachka As Integer = 0
    Public Property Projek As Integer = 0
    Public Property Repara As Integer = 0
    Public Property SAdres As Integer = 0
    Public Property SArchi As Integer = 0
    Public Property SArtik As Integer = 0
    Public Property SInter As Integer = 0
    Public Property SKunde As Integer = 0
    Public Property SLeist As Integer = 0
    Public Property SLiefe As Integer = 0
    Public Property Statis As Integer = 0
    Public Property Waren As Integer = 0
End Class
End Namespace
