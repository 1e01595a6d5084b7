' Holds command-line values as plain get/set properties with no validation. Nothing here parses
' arguments, so each property keeps its default until set: strings stay Nothing, BenutzerNr stays
' zero and TitelEinfuegbar stays Nothing.
Namespace DataClasses
Public Class CmdLineArgs

    Private _XmlDatei As String
    Public Property XmlDatei As String
        Get
            Return _XmlDatei
        End Get
        Set(value As String)
            _XmlDatei = value
        End Set
    End Property

    Private _SqlServer As String
    Public Property SqlServer As String
        Get
            Return _SqlServer
        End Get
        Set(value As String)
            _SqlServer = value
        End Set
    End Property

    Private _SqlUser As String
    Public Property SqlUser As String
        Get
            Return _SqlUser
        End Get
        Set(value As String)
            _SqlUser = value
        End Set
    End Property

    Private _SqlPassword As String
    Public Property SqlPassword As String
        Get
            Return _SqlPassword
        End Get
        Set(value As String)
            _SqlPassword = value
        End Set
    End Property

    Private _DbPath As String
    Public Property DbPath As String
        Get
            Return _DbPath
        End Get
        Set(value As String)
            _DbPath = value
        End Set
    End Property

    ''' <summary>
    ''' Zero is also the value when nothing was set, so this property cannot signal absence the way
    ''' TitelEinfuegbar can.
    ''' </summary>
    Private _BenutzerNr As Integer
    Public Property BenutzerNr As Integer
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            _BenutzerNr = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so that a missing value can be told apart from an explicit False; check HasValue
    ''' before reading Value.
    ''' </summary>
    Private _TitelEinfuegbar As Boolean?
    Public Property TitelEinfuegbar As Boolean?
        Get
            Return _TitelEinfuegbar
        End Get
        Set(value As Boolean?)
            _TitelEinfuegbar = value
        End Set
    End Property

End Class
End Namespace
