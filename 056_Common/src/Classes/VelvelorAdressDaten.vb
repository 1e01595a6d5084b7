' Plain holder for one customer's address and transfer data, with no events or persistence of its
' own. Every string property turns Nothing into an empty string. All string properties except
' KundeGUID and KundeNr are cut to their public MaxLen constant, so a value read back is never
' Nothing and never longer than that limit. The integer properties store any value as given.
Namespace Classes
''' <summary>
''' Classe um Adress Daten zu Lagern
''' </summary>
Public Class VelvelorAdressDaten
#Region "Constants"
    ''' <summary>
    ''' Public limits that the setters below apply with Left; being public, other code can read the
    ''' same limits.
    ''' </summary>
    Public Const AnredeMaxLen As Integer = 50
    Public Const EMailMaxLen As Integer = 150
    Public Const Name1MaxLen As Integer = 50
    Public Const Name2MaxLen As Integer = 50
    Public Const Name3MaxLen As Integer = 50
    Public Const Name4MaxLen As Integer = 50
    Public Const NKZMaxLen As Integer = 3
    Public Const OrtMaxLen As Integer = 50
    Public Const PLZMaxLen As Integer = 5
    Public Const StraßeMaxLen As Integer = 50
#End Region

#Region "Felder"
    ''' <summary>
    ''' Every field starts as an empty string or 0, so a new object already returns non-Nothing
    ''' strings from all getters.
    ''' </summary>
    Private _Anrede As String = ""
    Private _EMail As String = ""
    Private _IDKunde As Integer = 0
    Private _KundeGUID As String = ""
    Private _KundeNr As String = ""
    Private _LfdNr As Integer = 0
    Private _Name1 As String = ""
    Private _Name2 As String = ""
    Private _Name3 As String = ""
    Private _Name4 As String = ""
    Private _NKZ As String = ""
    Private _Ort As String = ""
    Private _PLZ As String = ""
    Private _Straße As String = ""
    Private _WebDatum As Integer = 0
#End Region

#Region "Properties"
    ''' <summary>
    ''' Anrede
    ''' </summary>
    Public Property Anrede As String
        Get
            Return _Anrede
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "" first, then Left keeps at most 50 characters, so a 60-character
            ' value is stored as its first 50 and the rest is dropped without error.
            Dim strValue As String = Left(If(value, ""), AnredeMaxLen)

            ' The equality check only skips an identical assignment; since this class raises no
            ' change notification, the stored result is the same either way.
            If Not String.Equals(strValue, _Anrede) Then
                _Anrede = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' EMail
    ''' </summary>
    Public Property EMail As String
        Get
            Return _EMail
        End Get
        Set(ByVal value As String)
            ' Same pattern with 150 characters: a 200-character address keeps its first 150.
            Dim strValue As String = Left(If(value, ""), EMailMaxLen)

            If Not String.Equals(strValue, _EMail) Then
                _EMail = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' ID des Kunde Datensatzes
    ''' </summary>
    Public Property IDKunde As Integer
        Get
            Return _IDKunde
        End Get
        Set(ByVal value As Integer)
            ' Any integer, including 0 and negative values, is accepted unchanged.
            If value <> _IDKunde Then
                _IDKunde = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kunde GUID
    ''' </summary>
    Public Property KundeGUID As String
        Get
            Return _KundeGUID
        End Get
        Set(ByVal value As String)
            ' Only Nothing is replaced; the text is neither trimmed, truncated nor checked for
            ' format.
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _KundeGUID) Then
                _KundeGUID = strValue
            End If
        End Set
    End Property


    ''' <summary>
    ''' Kundennummer
    ''' </summary>
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(ByVal value As String)
            ' Like KundeGUID, the customer number is stored at full length.
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _KundeNr) Then
                _KundeNr = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as given without a range check; the initial value is 0.
    ''' </summary>
    Public Property LfdNr As Integer
        Get
            Return _LfdNr
        End Get
        Set(ByVal value As Integer)
            If value <> _LfdNr Then
                _LfdNr = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name1
    ''' </summary>
    Public Property Name1 As String
        Get
            Return _Name1
        End Get
        Set(ByVal value As String)
            ' Name1 to Name4 are each cut to 50 characters on their own, so overflow is dropped
            ' rather than moved into the next line.
            Dim strValue As String = Left(If(value, ""), Name1MaxLen)

            If Not String.Equals(strValue, _Name1) Then
                _Name1 = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name2
    ''' </summary>
    Public Property Name2 As String
        Get
            Return _Name2
        End Get
        Set(ByVal value As String)
            Dim strValue As String = Left(If(value, ""), Name2MaxLen)

            If Not String.Equals(strValue, _Name2) Then
                _Name2 = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name3
    ''' </summary>
    Public Property Name3 As String
        Get
            Return _Name3
        End Get
        Set(ByVal value As String)
            Dim strValue As String = Left(If(value, ""), Name3MaxLen)

            If Not String.Equals(strValue, _Name3) Then
                _Name3 = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name4
    ''' </summary>
    Public Property Name4 As String
        Get
            Return _Name4
        End Get
        Set(ByVal value As String)
            Dim strValue As String = Left(If(value, ""), Name4MaxLen)

            If Not String.Equals(strValue, _Name4) Then
                _Name4 = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nationalitäts-Kennzeichen
    ''' </summary>
    Public Property NKZ As String
        Get
            Return _NKZ
        End Get
        Set(ByVal value As String)
            ' Cut to 3 characters, e.g. "ABCD" is stored as "ABC".
            Dim strValue As String = Left(If(value, ""), NKZMaxLen)

            If Not String.Equals(strValue, _NKZ) Then
                _NKZ = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ort
    ''' </summary>
    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(ByVal value As String)
            Dim strValue As String = Left(If(value, ""), OrtMaxLen)

            If Not String.Equals(strValue, _Ort) Then
                _Ort = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' PLZ
    ''' </summary>
    Public Property PLZ As String
        Get
            Return _PLZ
        End Get
        Set(ByVal value As String)
            ' Keeps 5 characters, so "123456" becomes "12345"; the content is not checked, so
            ' letters pass as well.
            Dim strValue As String = Left(If(value, ""), PLZMaxLen)

            If Not String.Equals(strValue, _PLZ) Then
                _PLZ = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Straße
    ''' </summary>
    Public Property Straße As String
        Get
            Return _Straße
        End Get
        Set(ByVal value As String)
            ' Keeps 50 characters, the same limit as the name lines.
            Dim strValue As String = Left(If(value, ""), StraßeMaxLen)

            If Not String.Equals(strValue, _Straße) Then
                _Straße = strValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kunde WebDatum
    ''' </summary>
    Public Property WebDatum As Integer
        Get
            Return _WebDatum
        End Get
        Set(ByVal value As Integer)
            ' Stored as the integer given; no conversion or range check happens here.
            If value <> _WebDatum Then
                _WebDatum = value
            End If
        End Set
    End Property
#End Region
End Class
End Namespace
