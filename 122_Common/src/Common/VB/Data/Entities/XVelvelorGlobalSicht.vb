' Holds one row of data as a bindable object: a Boolean flag, two optional timestamps each with a
' user text beside it, a company name and number, and a run of integer counters. Every property
' keeps its value in a private field. Through OnPropertyChanged, inherited from
' PropertyChangedBase, it announces a change only when the new value differs from the stored one.
' Text properties turn Nothing into "" and cut the text to their MaxLen constant before comparing,
' so the stored value always fits that limit. No property reads or sets another, so they can be
' assigned in any order.
Option Explicit On
Option Infer Off
Option Strict On


Namespace Common.VB.Data.Entities
''' <summary>
''' Repräsentiert eine Zeile einer Benutzersicht von XVelvelor_Global.
''' Quelle: VIEW dbo.v4SynchDaten_XVelvelor_Global_Sicht
''' </summary>
Public Class XVelvelorGlobalSicht
    Inherits Common.VB.Classes.PropertyChangedBase

#Region "Konstanten"
    ''' <summary>
    ''' Each PropertyName constant holds the same text that NameOf passes to OnPropertyChanged in
    ''' the matching setter, so code outside the class can refer to a notified name through a
    ''' constant. The MaxLen constants set the truncation limits the text setters apply.
    ''' </summary>
    Public Const AbgleichCloudPropertyName As String = "AbgleichCloud"
    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    ''' <summary>
    ''' 50 characters is the cut-off for AngelegtWer; BearbeitetWer and Firmenname use their own
    ''' constants with the same value, so each limit can be changed on its own.
    ''' </summary>
    Public Const AngelegtWerMaxLen As Integer = 50
    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Const BearbeitetWannPropertyName As String = "BearbeitetWann"
    Public Const BearbeitetWerMaxLen As Integer = 50
    Public Const BearbeitetWerPropertyName As String = "BearbeitetWer"
    Public Const FirmennameMaxLen As Integer = 50
    Public Const FirmennamePropertyName As String = "Firmenname"
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    Public Const FirmenPropertyName As String = "Firmen"
    Public Const LagerdPropertyName As String = "Lagerd"
    Public Const MitarbPropertyName As String = "Mitarb"
    Public Const NachkaPropertyName As String = "Nachka"
    Public Const ProjekPropertyName As String = "Projek"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const ReparaPropertyName As String = "Repara"
    Public Const SAdresPropertyName As String = "SAdres"
    Public Const SArchiPropertyName As String = "SArchi"
    Public Const SArtikPropertyName As String = "SArtik"
    Public Const SInterPropertyName As String = "SInter"
    Public Const SKundePropertyName As String = "SKunde"
    Public Const SLeistPropertyName As String = "SLeist"
    Public Const SLiefePropertyName As String = "SLiefe"
    Public Const StatisPropertyName As String = "Statis"
    Public Const WarenPropertyName As String = "Waren"
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Starts as False, so assigning False to a new instance raises no notification.
    ''' </summary>
    Private _AbgleichCloud As Boolean = False

    Public Property AbgleichCloud As Boolean
        Get
            Return _AbgleichCloud
        End Get
        Set
            ' Returning early keeps a repeated assignment of the same value from raising
            ' PropertyChanged again.
            If Value = _AbgleichCloud Then Exit Property
            _AbgleichCloud = Value
            OnPropertyChanged(NameOf(AbgleichCloud))
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no timestamp is set, and it is also the starting value.
    ''' </summary>
    Private _AngelegtWann As Date? = Nothing

    Public Property AngelegtWann As Date?
        Get
            Return _AngelegtWann
        End Get
        Set
            ' With Date? operands, VB's = yields Nothing when either side is Nothing, and If
            ' treats that as false. Any assignment where the old or new value is Nothing therefore
            ' goes on to store it and raise the notification; only two equal non-Nothing dates
            ' exit here.
            If Value = _AngelegtWann Then Exit Property
            _AngelegtWann = Value
            OnPropertyChanged(NameOf(AngelegtWann))
        End Set
    End Property

    Private _AngelegtWer As String = ""

    Public Property AngelegtWer As String
        Get
            Return _AngelegtWer
        End Get
        Set
            ' If(Value, "") maps Nothing to an empty string before Strings.Left cuts the text to
            ' 50 characters. For example, a 60-character name is stored as its first 50; assigning
            ' it again compares equal to that stored prefix and raises nothing.
            Dim newValue As String = Strings.Left(If(Value, ""), AngelegtWerMaxLen)
            ' String.Equals compares ordinally and case-sensitively, so "Admin" replacing "admin"
            ' counts as a change.
            If String.Equals(newValue, _AngelegtWer) Then Exit Property
            _AngelegtWer = newValue
            OnPropertyChanged(NameOf(AngelegtWer))
        End Set
    End Property

    Private _BearbeitetWann As Date? = Nothing

    Public Property BearbeitetWann As Date?
        Get
            Return _BearbeitetWann
        End Get
        Set
            ' Same nullable comparison as AngelegtWann: an assignment with Nothing on either side
            ' is never treated as unchanged.
            If Value = _BearbeitetWann Then Exit Property
            _BearbeitetWann = Value
            OnPropertyChanged(NameOf(BearbeitetWann))
        End Set
    End Property

    Private _BearbeitetWer As String = ""

    Public Property BearbeitetWer As String
        Get
            Return _BearbeitetWer
        End Get
        Set
            ' Same null-to-empty and truncation rule as AngelegtWer, using BearbeitetWerMaxLen.
            Dim newValue As String = Strings.Left(If(Value, ""), BearbeitetWerMaxLen)
            If String.Equals(newValue, _BearbeitetWer) Then Exit Property
            _BearbeitetWer = newValue
            OnPropertyChanged(NameOf(BearbeitetWer))
        End Set
    End Property

    Private _Firmen As Integer = 0

    Public Property Firmen As Integer
        Get
            Return _Firmen
        End Get
        Set
            ' The integer properties from here on follow one pattern: default 0, exit when equal,
            ' otherwise store the value and notify with the property's own name.
            If Value = _Firmen Then Exit Property
            _Firmen = Value
            OnPropertyChanged(NameOf(Firmen))
        End Set
    End Property

    Private _Firmenname As String = ""

    Public Property Firmenname As String
        Get
            Return _Firmenname
        End Get
        Set
            ' Firmenname gets the same handling, limited by FirmennameMaxLen; characters past 50
            ' are dropped without any error or notice to the caller.
            Dim newValue As String = Strings.Left(If(Value, ""), FirmennameMaxLen)
            If String.Equals(newValue, _Firmenname) Then Exit Property
            _Firmenname = newValue
            OnPropertyChanged(NameOf(Firmenname))
        End Set
    End Property

    Private _FirmenNr As Integer = 0

    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set
            If Value = _FirmenNr Then Exit Property
            _FirmenNr = Value
            OnPropertyChanged(NameOf(FirmenNr))
        End Set
    End Property

    Private _Lagerd As Integer = 0

    Public Property Lagerd As Integer
        Get
            Return _Lagerd
        End Get
        Set
            If Value = _Lagerd Then Exit Property
            _Lagerd = Value
            OnPropertyChanged(NameOf(Lagerd))
        End Set
    End Property

    Private _Mitarb As Integer = 0

    Public Property Mitarb As Integer
        Get
            Return _Mitarb
        End Get
        Set
            If Value = _Mitarb Then Exit Property
            _Mitarb = Value
            OnPropertyChanged(NameOf(Mitarb))
        End Set
    End Property

    Private _Nachka As Integer = 0

    Public Property Nachka As Integer
        Get
            Return _Nachka
        End Get
        Set
            If Value = _Nachka Then Exit Property
            _Nachka = Value
            OnPropertyChanged(NameOf(Nachka))
        End Set
    End Property

    Private _Projek As Integer = 0

    Public Property Projek As Integer
        Get
            Return _Projek
        End Get
        Set
            If Value = _Projek Then Exit Property
            _Projek = Value
            OnPropertyChanged(NameOf(Projek))
        End Set
    End Property

    ''' <summary>
    ''' RecordNr is an ordinary settable integer with default 0; the class itself does nothing to
    ''' keep it unique or non-zero.
    ''' </summary>
    Private _RecordNr As Integer = 0

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set
            If Value = _RecordNr Then Exit Property
            _RecordNr = Value
            OnPropertyChanged(NameOf(RecordNr))
        End Set
    End Property

    Private _Repara As Integer = 0

    Public Property Repara As Integer
        Get
            Return _Repara
        End Get
        Set
            If Value = _Repara Then Exit Property
            _Repara = Value
            OnPropertyChanged(NameOf(Repara))
        End Set
    End Property

    Private _SAdres As Integer = 0

    Public Property SAdres As Integer
        Get
            Return _SAdres
        End Get
        Set
            If Value = _SAdres Then Exit Property
            _SAdres = Value
            OnPropertyChanged(NameOf(SAdres))
        End Set
    End Property

    Private _SArchi As Integer = 0

    Public Property SArchi As Integer
        Get
            Return _SArchi
        End Get
        Set
            If Value = _SArchi Then Exit Property
            _SArchi = Value
            OnPropertyChanged(NameOf(SArchi))
        End Set
    End Property

    Private _SArtik As Integer = 0

    Public Property SArtik As Integer
        Get
            Return _SArtik
        End Get
        Set
            If Value = _SArtik Then Exit Property
            _SArtik = Value
            OnPropertyChanged(NameOf(SArtik))
        End Set
    End Property

    Private _SInter As Integer = 0

    Public Property SInter As Integer
        Get
            Return _SInter
        End Get
        Set
            If Value = _SInter Then Exit Property
            _SInter = Value
            OnPropertyChanged(NameOf(SInter))
        End Set
    End Property

    Private _SKunde As Integer = 0

    Public Property SKunde As Integer
        Get
            Return _SKunde
        End Get
        Set
            If Value = _SKunde Then Exit Property
            _SKunde = Value
            OnPropertyChanged(NameOf(SKunde))
        End Set
    End Property

    Private _SLeist As Integer = 0

    Public Property SLeist As Integer
        Get
            Return _SLeist
        End Get
        Set
            If Value = _SLeist Then Exit Property
            _SLeist = Value
            OnPropertyChanged(NameOf(SLeist))
        End Set
    End Property

    Private _SLiefe As Integer = 0

    Public Property SLiefe As Integer
        Get
            Return _SLiefe
        End Get
        Set
            If Value = _SLiefe Then Exit Property
            _SLiefe = Value
            OnPropertyChanged(NameOf(SLiefe))
        End Set
    End Property

    Private _Statis As Integer = 0

    Public Property Statis As Integer
        Get
            Return _Statis
        End Get
        Set
            If Value = _Statis Then Exit Property
            _Statis = Value
            OnPropertyChanged(NameOf(Statis))
        End Set
    End Property

    Private _Waren As Integer = 0

    Public Property Waren As Integer
        Get
            Return _Waren
        End Get
        Set
            ' As with every integer field here, no range is enforced, so negative values are
            ' stored and announced like any other.
            If Value = _Waren Then Exit Property
            _Waren = Value
            OnPropertyChanged(NameOf(Waren))
        End Set
    End Property
#End Region

End Class
End Namespace
