' Holds one record's text and number columns as a bindable object. Each string property trims
' incoming text to a fixed length before storing it, and every property reports a change through
' the inherited OnPropertyChanged only when the stored value actually differs. The public
' constants pair each property with its maximum length and with the exact name string passed in
' notifications, so callers can refer to them instead of retyping literals. No property reads or
' writes another, so they can be set in any order.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Inherits PropertyChangedBase, which supplies the OnPropertyChanged method that every setter
''' calls with one of the name constants below.
''' </summary>
Public Class VelvelorFirma
  Inherits PropertyChangedBase

  ''' <summary>
  ''' Each MaxLen constant matches the number its setter passes to Left, but the setters use literal
  ''' numbers rather than these constants, so changing a limit means editing both places.
  ''' </summary>
  Public Const AngelegtWannMaxLen As Integer = 10
  ''' <summary>
  ''' The PropertyName constants are the strings handed to OnPropertyChanged. They must stay spelled
  ''' exactly like the property names, including the umlaut in GeändertWann and GeändertWer, or
  ''' listeners that match by name will miss the change.
  ''' </summary>
  Public Const AngelegtWannPropertyName As String = "AngelegtWann"

  Public Const AngelegtWerMaxLen As Integer = 50
  Public Const AngelegtWerPropertyName As String = "AngelegtWer"

  Public Const FirmenMaxLen As Integer = 255
  Public Const FirmenPropertyName As String = "Firmen"

  Public Const FirmennameMaxLen As Integer = 50
  Public Const FirmennamePropertyName As String = "Firmenname"

  Public Const GeändertWannMaxLen As Integer = 10
  Public Const GeändertWannPropertyName As String = "GeändertWann"

  Public Const GeändertWerMaxLen As Integer = 50
  Public Const GeändertWerPropertyName As String = "GeändertWer"

  Public Const LagerdMaxLen As Integer = 255
  Public Const LagerdPropertyName As String = "Lagerd"

  Public Const MitarbMaxLen As Integer = 255
  Public Const MitarbPropertyName As String = "Mitarb"

  Public Const NachkaMaxLen As Integer = 255
  Public Const NachkaPropertyName As String = "Nachka"

  Public Const ProjekMaxLen As Integer = 255
  Public Const ProjekPropertyName As String = "Projek"

  ''' <summary>
  ''' RecordNr has no MaxLen constant because it is an Integer and its setter never truncates.
  ''' </summary>
  Public Const RecordNrPropertyName As String = "RecordNr"

  Public Const ReparaMaxLen As Integer = 255
  Public Const ReparaPropertyName As String = "Repara"

  Public Const SAdresMaxLen As Integer = 255
  Public Const SAdresPropertyName As String = "SAdres"

  Public Const SArchiMaxLen As Integer = 255
  Public Const SArchiPropertyName As String = "SArchi"

  Public Const SArtikMaxLen As Integer = 255
  Public Const SArtikPropertyName As String = "SArtik"

  Public Const SInterMaxLen As Integer = 255
  Public Const SInterPropertyName As String = "SInter"

  Public Const SKundeMaxLen As Integer = 255
  Public Const SKundePropertyName As String = "SKunde"

  Public Const SLeistMaxLen As Integer = 255
  Public Const SLeistPropertyName As String = "SLeist"

  Public Const SLiefeMaxLen As Integer = 255
  Public Const SLiefePropertyName As String = "SLiefe"

  Public Const StatisMaxLen As Integer = 255
  Public Const StatisPropertyName As String = "Statis"

  ''' <summary>
  ''' String fields start as the empty string rather than Nothing, so a getter read before any
  ''' assignment returns "".
  ''' </summary>
  Private _AngelegtWann As String = ""

  Private _AngelegtWer As String = ""

  Private _Firmen As String = ""

  Private _Firmenname As String = ""

  Private _GeändertWann As String = ""

  Private _GeändertWer As String = ""

  Private _Lagerd As String = ""

  Private _Mitarb As String = ""

  Private _Nachka As String = ""

  Private _Projek As String = ""

  ''' <summary>
  ''' RecordNr starts at zero, and the setter only notifies on a difference, so assigning 0 to a
  ''' fresh instance raises no notification.
  ''' </summary>
  Private _RecordNr As Integer = 0

  Private _Repara As String = ""

  Private _SAdres As String = ""

  Private _SArchi As String = ""

  Private _SArtik As String = ""

  Private _SInter As String = ""

  Private _SKunde As String = ""

  Private _SLeist As String = ""

  Private _SLiefe As String = ""

  Private _Statis As String = ""

  Public Property AngelegtWann() As String
    Get
      Return _AngelegtWann
    End Get
    Set(ByVal value As String)
      ' Left keeps at most the first 10 characters and returns "" for Nothing. For example, the
      ' 12-character value "ABCDEFGHIJKL" is stored as "ABCDEFGHIJ".
      Dim newValue As String = Left(value, 10)
      ' The comparison uses the truncated value, so assigning "ABCDEFGHIJXY" after "ABCDEFGHIJKL"
      ' leaves the field unchanged and raises nothing. The shared Equals compares string contents
      ' case-sensitively, so "abc" replacing "ABC" does notify.
      If Equals(newValue, _AngelegtWann) = False Then
        _AngelegtWann = newValue
        ' Notification comes after the field is written, so a handler that reads AngelegtWann back
        ' sees the new value.
        OnPropertyChanged(AngelegtWannPropertyName)
      End If
    End Set
  End Property

  Public Property AngelegtWer() As String
    Get
      Return _AngelegtWer
    End Get
    Set(ByVal value As String)
      ' Same truncate, compare and notify pattern, with a 50-character limit matching
      ' AngelegtWerMaxLen.
      Dim newValue As String = Left(value, 50)
      If Equals(newValue, _AngelegtWer) = False Then
        _AngelegtWer = newValue
        OnPropertyChanged(AngelegtWerPropertyName)
      End If
    End Set
  End Property

  Public Property Firmen() As String
    Get
      Return _Firmen
    End Get
    Set(ByVal value As String)
      ' From here on every string property caps at 255 characters, except Firmenname (50),
      ' GeändertWann (10) and GeändertWer (50).
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Firmen) = False Then
        _Firmen = newValue
        OnPropertyChanged(FirmenPropertyName)
      End If
    End Set
  End Property

  Public Property Firmenname() As String
    Get
      Return _Firmenname
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 50)
      If Equals(newValue, _Firmenname) = False Then
        _Firmenname = newValue
        OnPropertyChanged(FirmennamePropertyName)
      End If
    End Set
  End Property

  Public Property GeändertWann() As String
    Get
      Return _GeändertWann
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 10)
      If Equals(newValue, _GeändertWann) = False Then
        _GeändertWann = newValue
        OnPropertyChanged(GeändertWannPropertyName)
      End If
    End Set
  End Property

  Public Property GeändertWer() As String
    Get
      Return _GeändertWer
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 50)
      If Equals(newValue, _GeändertWer) = False Then
        _GeändertWer = newValue
        OnPropertyChanged(GeändertWerPropertyName)
      End If
    End Set
  End Property

  Public Property Lagerd() As String
    Get
      Return _Lagerd
    End Get
    Set(ByVal value As String)
      ' Assigning Nothing to Lagerd while it already holds "" raises no notification, because Left
      ' turns Nothing into "" and the two values then compare equal.
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Lagerd) = False Then
        _Lagerd = newValue
        OnPropertyChanged(LagerdPropertyName)
      End If
    End Set
  End Property

  Public Property Mitarb() As String
    Get
      Return _Mitarb
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Mitarb) = False Then
        _Mitarb = newValue
        OnPropertyChanged(MitarbPropertyName)
      End If
    End Set
  End Property

  Public Property Nachka() As String
    Get
      Return _Nachka
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Nachka) = False Then
        _Nachka = newValue
        OnPropertyChanged(NachkaPropertyName)
      End If
    End Set
  End Property

  Public Property Projek() As String
    Get
      Return _Projek
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Projek) = False Then
        _Projek = newValue
        OnPropertyChanged(ProjekPropertyName)
      End If
    End Set
  End Property

  Public Property RecordNr() As Integer
    Get
      Return _RecordNr
    End Get
    Set(ByVal value As Integer)
      ' A plain Integer comparison with <> takes the place of the truncate-then-Equals steps used
      ' by the string setters, and any Integer value, including a negative one, is accepted.
      If value <> _RecordNr Then
        _RecordNr = value
        OnPropertyChanged(RecordNrPropertyName)
      End If
    End Set
  End Property

  Public Property Repara() As String
    Get
      Return _Repara
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Repara) = False Then
        _Repara = newValue
        OnPropertyChanged(ReparaPropertyName)
      End If
    End Set
  End Property

  Public Property SAdres() As String
    Get
      Return _SAdres
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SAdres) = False Then
        _SAdres = newValue
        OnPropertyChanged(SAdresPropertyName)
      End If
    End Set
  End Property

  Public Property SArchi() As String
    Get
      Return _SArchi
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SArchi) = False Then
        _SArchi = newValue
        OnPropertyChanged(SArchiPropertyName)
      End If
    End Set
  End Property

  Public Property SArtik() As String
    Get
      Return _SArtik
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SArtik) = False Then
        _SArtik = newValue
        OnPropertyChanged(SArtikPropertyName)
      End If
    End Set
  End Property

  Public Property SInter() As String
    Get
      Return _SInter
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SInter) = False Then
        _SInter = newValue
        OnPropertyChanged(SInterPropertyName)
      End If
    End Set
  End Property

  Public Property SKunde() As String
    Get
      Return _SKunde
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SKunde) = False Then
        _SKunde = newValue
        OnPropertyChanged(SKundePropertyName)
      End If
    End Set
  End Property

  Public Property SLeist() As String
    Get
      Return _SLeist
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SLeist) = False Then
        _SLeist = newValue
        OnPropertyChanged(SLeistPropertyName)
      End If
    End Set
  End Property

  Public Property SLiefe() As String
    Get
      Return _SLiefe
    End Get
    Set(ByVal value As String)
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _SLiefe) = False Then
        _SLiefe = newValue
        OnPropertyChanged(SLiefePropertyName)
      End If
    End Set
  End Property

  Public Property Statis() As String
    Get
      Return _Statis
    End Get
    Set(ByVal value As String)
      ' Like every other setter here, Statis stores and notifies for its own property only.
      ' Setting any value does not update GeändertWann or GeändertWer automatically.
      Dim newValue As String = Left(value, 255)
      If Equals(newValue, _Statis) = False Then
        _Statis = newValue
        OnPropertyChanged(StatisPropertyName)
      End If
    End Set
  End Property
End Class
End Namespace
