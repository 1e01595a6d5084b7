' Plain data holder for one evaluation row: each property reads and writes its own private field,
' with no validation, no change notification and no computed values. Unset fields keep the
' language defaults, which are Nothing for the strings, 0 for the numbers and False for Reparatur.
Namespace DataClasses
Public Class ProjektauswertungErbracht
    Private _PrjNr As String
    Private _Reparatur As Boolean
    ''' <summary>
    ''' MitarbeiterRecNr is an Integer while MA_Nummer below is a String, and nothing in this class
    ''' keeps the two in step; the same holds for LohnartRecNr and LA_Nummer.
    ''' </summary>
    Private _MitarbeiterRecNr As Integer
    Private _LohnartRecNr As Integer
    ''' <summary>
    ''' Stunden, StundenLohn and Festbetrag are stored independently; the class derives no amount
    ''' from them, so any total has to be computed by the caller.
    ''' </summary>
    Private _Stunden As Double
    Private _MA_Nummer As String
    Private _LA_Nummer As String
    Private _StundenLohn As Double
    Private _Festbetrag As Double

    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = value
        End Set
    End Property

    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            _Reparatur = value
        End Set
    End Property

    Public Property MitarbeiterRecNr As Integer
        Get
            Return _MitarbeiterRecNr
        End Get
        Set(value As Integer)
            _MitarbeiterRecNr = value
        End Set
    End Property

    Public Property LohnartRecNr As Integer
        Get
            Return _LohnartRecNr
        End Get
        Set(value As Integer)
            _LohnartRecNr = value
        End Set
    End Property

    Public Property Stunden As Double
        Get
            Return _Stunden
        End Get
        Set(value As Double)
            _Stunden = value
        End Set
    End Property

    Public Property MA_Nummer As String
        Get
            Return _MA_Nummer
        End Get
        Set(value As String)
            _MA_Nummer = value
        End Set
    End Property

    Public Property LA_Nummer As String
        Get
            Return _LA_Nummer
        End Get
        Set(value As String)
            _LA_Nummer = value
        End Set
    End Property

    Public Property StundenLohn As Double
        Get
            Return _StundenLohn
        End Get
        Set(value As Double)
            _StundenLohn = value
        End Set
    End Property

    Public Property Festbetrag As Double
        Get
            Return _Festbetrag
        End Get
        Set(value As Double)
            _Festbetrag = value
        End Set
    End Property


End Class
End Namespace
