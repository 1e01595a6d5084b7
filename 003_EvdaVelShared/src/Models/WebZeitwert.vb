' Holds one time-entry record with start and end times, text fields such as Tätigkeit, PrjNr,
' LohnartNr, MitarbeiterNr and KundenNr, review fields and an export flag. Each string property
' turns Nothing into an empty string and truncates with Left to the constants listed at the top of
' the class. Beginn, Ende and GeprüftAm are nullable, while LastUpdate is a plain Date.
Namespace Models
'Zeitwerte
Public Class WebZeitwert
    Public Const AppCodeMaxLen = 1
    Public Const TätigkeitMaxLen = 150
    Public Const PosSchluesselMaxLen = 32
    Public Const PrjNrMaxLen = 8
    Public Const LohnartNrMaxLen = 4
    Public Const MitarbeiterNrMaxLen = 4
    Public Const KundenNrMaxLen = 10
    Public Const BemerkungMaxLen = 100
    Public Const GeprüftVonMaxLen = 100
    Public Property Beginn As DateTime? = Nothing

    ''' <summary>
    ''' Beginn and Ende are separate nullable values; the class neither requires both nor checks
    ''' that Ende comes after Beginn.
    ''' </summary>
    Public Property Ende As DateTime? = Nothing


    Private _AppCode As String = ""
    Public Property AppCode As String
        Get
            Return _AppCode
        End Get
        Set(value As String)
            _AppCode = Left(If(value, ""), AppCodeMaxLen)
        End Set
    End Property

    Private _Tätigkeit As String = ""
    Public Property Tätigkeit As String
        Get
            Return _Tätigkeit
        End Get
        Set(value As String)
            _Tätigkeit = Left(If(value, ""), TätigkeitMaxLen)
        End Set
    End Property

    Private _PosSchluessel As String = ""
    Public Property PosSchluessel As String
        Get
            Return _PosSchluessel
        End Get
        Set(value As String)
            _PosSchluessel = Left(If(value, ""), PosSchluesselMaxLen)
        End Set
    End Property

    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = Left(If(value, ""), PrjNrMaxLen)
        End Set
    End Property

    Private _LohnartNr As String = ""
    Public Property LohnartNr As String
        Get
            Return _LohnartNr
        End Get
        Set(value As String)
            _LohnartNr = Left(If(value, ""), LohnartNrMaxLen)
        End Set
    End Property

    Public Property FirmenNr As Integer = 0

    Private _MitarbeiterNr As String = ""
    Public Property MitarbeiterNr As String
        Get
            Return _MitarbeiterNr
        End Get
        Set(value As String)
            _MitarbeiterNr = Left(If(value, ""), MitarbeiterNrMaxLen)
        End Set
    End Property

    Private _KundenNr As String = ""
    Public Property KundenNr As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            ' Customer number limited to 10 characters, matching KundeNrMaxLen in the other models
            ' despite the different property name.
            _KundenNr = Left(If(value, ""), KundenNrMaxLen)
        End Set
    End Property

    Public Property Reparatur As Boolean = False

    ''' <summary>
    ''' Stays Nothing until set; GeprüftVon is a separate property and is not filled in together
    ''' with it.
    ''' </summary>
    Public Property GeprüftAm As DateTime? = Nothing

    Private _GeprüftVon As String = ""
    Public Property GeprüftVon As String
        Get
            Return _GeprüftVon
        End Get
        Set(value As String)
            _GeprüftVon = Left(If(value, ""), GeprüftVonMaxLen)
        End Set
    End Property

    Public Property Export As Boolean = False

    Private _Bemerkung As String = ""
    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set(value As String)
            _Bemerkung = Left(If(value, ""), BemerkungMaxLen)
        End Set
    End Property

    Public Property ID_Projekt As Integer = 0

	Public Property ID_Zeitwert as integer = 0

    ''' <summary>
    ''' Date is not nullable, so initialising with Nothing gives the default DateTime value
    ''' (DateTime.MinValue) rather than an empty value; code that tests for an unset LastUpdate must
    ''' compare against that default.
    ''' </summary>
    Public Property LastUpdate As Date = Nothing

End Class
End Namespace
