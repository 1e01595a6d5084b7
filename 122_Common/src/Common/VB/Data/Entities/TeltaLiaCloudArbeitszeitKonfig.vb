' Holds one working-time setup as bindable properties: hours per day for a summer and a winter
' set, up to four breaks with start text, duration and a flag, a season range, and several
' independent switches and numbers. Every setter follows the same path. It normalises the incoming
' value (strings are made non-null and cut to a fixed length), compares it with the backing field,
' and only on a difference assigns the field and then calls the inherited OnPropertyChanged with
' the matching name constant. Each property owns its own field, and no setter reads or changes
' another property, so values can be set in any order and no cross-field rule is enforced.
Namespace Common.VB.Data.Entities
''' <summary>
''' Working-hours configuration: seasonal hours for the day suffixes Mo to Sa, up to four breaks,
''' and a season date range. There is no field for a seventh day.
''' </summary>
Public Class TeltaLiaCloudArbeitszeitKonfig
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Each MaxLen constant mirrors a literal inside its setter, and the setter does not read the
    ''' constant. Change both together, or the stored length and the constant will drift apart.
    ''' </summary>
    Public Const AdresseGPSMaxLen As Integer = 1
    ''' <summary>
    ''' These names feed OnPropertyChanged and must match the property names exactly for binding to
    ''' refresh.
    ''' </summary>
    Public Const AdresseGPSPropertyName As String = "AdresseGPS"
    ''' <summary>
    ''' The weekday name constants come in two sets of six, Sommer and Winter, one per suffix Mo,
    ''' Di, Mi, Do, Fr, Sa, giving twelve Double properties in all. Renaming a property without its
    ''' constant leaves OnPropertyChanged announcing a name that no longer exists.
    ''' </summary>
    Public Const ArbeitszeitSommerDiPropertyName As String = "ArbeitszeitSommerDi"
    Public Const ArbeitszeitSommerDoPropertyName As String = "ArbeitszeitSommerDo"
    Public Const ArbeitszeitSommerFrPropertyName As String = "ArbeitszeitSommerFr"
    Public Const ArbeitszeitSommerMiPropertyName As String = "ArbeitszeitSommerMi"
    Public Const ArbeitszeitSommerMoPropertyName As String = "ArbeitszeitSommerMo"
    Public Const ArbeitszeitSommerSaPropertyName As String = "ArbeitszeitSommerSa"
    Public Const ArbeitszeitWinterDiPropertyName As String = "ArbeitszeitWinterDi"
    Public Const ArbeitszeitWinterDoPropertyName As String = "ArbeitszeitWinterDo"
    Public Const ArbeitszeitWinterFrPropertyName As String = "ArbeitszeitWinterFr"
    Public Const ArbeitszeitWinterMiPropertyName As String = "ArbeitszeitWinterMi"
    Public Const ArbeitszeitWinterMoPropertyName As String = "ArbeitszeitWinterMo"
    Public Const ArbeitszeitWinterSaPropertyName As String = "ArbeitszeitWinterSa"
    Public Const GPSTrackingIntervalPropertyName As String = "GPSTrackingInterval"
    ''' <summary>
    ''' Pause_1MaxLen through Pause_4MaxLen are each 5, matching the Left(..., 5) in the four Pause
    ''' setters. The _Dauer and _Abwaehlbar members have no MaxLen because they are Integer and
    ''' Boolean and are not cut.
    ''' </summary>
    Public Const Pause_1MaxLen As Integer = 5
    Public Const Pause_1PropertyName As String = "Pause_1"
    Public Const Pause_1_DauerPropertyName As String = "Pause_1_Dauer"
    Public Const Pause_2MaxLen As Integer = 5
    Public Const Pause_2PropertyName As String = "Pause_2"
    Public Const Pause_2_DauerPropertyName As String = "Pause_2_Dauer"
    Public Const Pause_3MaxLen As Integer = 5
    Public Const Pause_3PropertyName As String = "Pause_3"
    Public Const Pause_3_DauerPropertyName As String = "Pause_3_Dauer"
    Public Const Pause_4MaxLen As Integer = 5
    Public Const Pause_4PropertyName As String = "Pause_4"
    Public Const Pause_4_DauerPropertyName As String = "Pause_4_Dauer"
    Public Const PauseAutoPropertyName As String = "PauseAuto"
    Public Const Pause_1_AbwaehlbarPropertyName As String = "Pause_1_Abwaehlbar"
    Public Const Pause_2_AbwaehlbarPropertyName As String = "Pause_2_Abwaehlbar"
    Public Const Pause_3_AbwaehlbarPropertyName As String = "Pause_3_Abwaehlbar"
    Public Const Pause_4_AbwaehlbarPropertyName As String = "Pause_4_Abwaehlbar"
    Public Const ProjektDeletePropertyName As String = "ProjektDelete"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const SommerEndePropertyName As String = "SommerEnde"
    Public Const SommerStartPropertyName As String = "SommerStart"
    ''' <summary>
    ''' Matches the Left(..., 4) in the UeberstundenLohnartNr setter. UeberstundenLohnartNr,
    ''' AdresseGPS and Pause_1 to Pause_4 are the only length-limited properties.
    ''' </summary>
    Public Const UeberstundenLohnartNrMaxLen As Integer = 4
    Public Const UeberstundenLohnartNrPropertyName As String = "UeberstundenLohnartNr"
    Public Const ZeitLockPropertyName As String = "ZeitLock"

    ''' <summary>
    ''' String fields start as "" and every string setter turns Nothing into "" before storing. A
    ''' string getter in this class therefore never returns Nothing, and callers may use .Length or
    ''' string methods on it without a null check.
    ''' </summary>
    Private _AdresseGPS As String = ""
    Public Property AdresseGPS As String
        Get
            Return _AdresseGPS
        End Get
        Set(value As String)
            ' Keeps at most the first character, so "XY" is stored as "X" and Nothing is stored as
            ' "".
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 1)
            ' String.Equals is ordinal and case-sensitive, so replacing "x" with "X" counts as a
            ' change. The comparison runs on the already-cut value, so setting "XY" while "X" is
            ' stored raises nothing.
            If Not String.Equals(val, _AdresseGPS) Then
                ' The field is written before OnPropertyChanged is called, so anything that call
                ' reads back from this object sees the new value.
                _AdresseGPS = val
                OnPropertyChanged(AdresseGPSPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Doubles are compared exactly, so a rounding difference such as 0.1 + 0.2 against 0.3 counts
    ''' as a change and notifies.
    ''' </summary>
    Private _ArbeitszeitSommerDi As Double = 0
    Public Property ArbeitszeitSommerDi As Double
        Get
            Return _ArbeitszeitSommerDi
        End Get
        Set(value As Double)
            ' NaN never equals itself, so assigning NaN raises the event on every set, even when
            ' NaN is already stored.
            If value <> _ArbeitszeitSommerDi Then
                _ArbeitszeitSommerDi = value
                OnPropertyChanged(ArbeitszeitSommerDiPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitSommerDo As Double = 0
    Public Property ArbeitszeitSommerDo As Double
        Get
            Return _ArbeitszeitSommerDo
        End Get
        Set(value As Double)
            ' Same exact comparison as ArbeitszeitSommerDi. Setting 8 while 8.0 is stored raises
            ' nothing. Because 0.0 and -0.0 compare equal, writing -0.0 over the default 0 neither
            ' stores it nor notifies.
            If value <> _ArbeitszeitSommerDo Then
                _ArbeitszeitSommerDo = value
                OnPropertyChanged(ArbeitszeitSommerDoPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitSommerFr As Double = 0
    Public Property ArbeitszeitSommerFr As Double
        Get
            Return _ArbeitszeitSommerFr
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitSommerFr Then
                _ArbeitszeitSommerFr = value
                OnPropertyChanged(ArbeitszeitSommerFrPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitSommerMi As Double = 0
    Public Property ArbeitszeitSommerMi As Double
        Get
            Return _ArbeitszeitSommerMi
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitSommerMi Then
                _ArbeitszeitSommerMi = value
                OnPropertyChanged(ArbeitszeitSommerMiPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No setter in either set limits the hours. Negative values or values above 24 are stored
    ''' unchanged, and nothing keeps a Sommer value related to its Winter counterpart.
    ''' </summary>
    Private _ArbeitszeitSommerMo As Double = 0
    Public Property ArbeitszeitSommerMo As Double
        Get
            Return _ArbeitszeitSommerMo
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitSommerMo Then
                _ArbeitszeitSommerMo = value
                OnPropertyChanged(ArbeitszeitSommerMoPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitSommerSa As Double = 0
    Public Property ArbeitszeitSommerSa As Double
        Get
            Return _ArbeitszeitSommerSa
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitSommerSa Then
                _ArbeitszeitSommerSa = value
                OnPropertyChanged(ArbeitszeitSommerSaPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Winter set repeats the Sommer pattern field for field. Both sets default to 0, so a day
    ''' that was never set reads as zero hours, not as missing.
    ''' </summary>
    Private _ArbeitszeitWinterDi As Double = 0
    Public Property ArbeitszeitWinterDi As Double
        Get
            Return _ArbeitszeitWinterDi
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterDi Then
                _ArbeitszeitWinterDi = value
                OnPropertyChanged(ArbeitszeitWinterDiPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitWinterDo As Double = 0
    Public Property ArbeitszeitWinterDo As Double
        Get
            Return _ArbeitszeitWinterDo
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterDo Then
                _ArbeitszeitWinterDo = value
                OnPropertyChanged(ArbeitszeitWinterDoPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitWinterFr As Double = 0
    Public Property ArbeitszeitWinterFr As Double
        Get
            Return _ArbeitszeitWinterFr
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterFr Then
                _ArbeitszeitWinterFr = value
                OnPropertyChanged(ArbeitszeitWinterFrPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitWinterMi As Double = 0
    Public Property ArbeitszeitWinterMi As Double
        Get
            Return _ArbeitszeitWinterMi
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterMi Then
                _ArbeitszeitWinterMi = value
                OnPropertyChanged(ArbeitszeitWinterMiPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitWinterMo As Double = 0
    Public Property ArbeitszeitWinterMo As Double
        Get
            Return _ArbeitszeitWinterMo
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterMo Then
                _ArbeitszeitWinterMo = value
                OnPropertyChanged(ArbeitszeitWinterMoPropertyName)
            End If
        End Set
    End Property

    Private _ArbeitszeitWinterSa As Double = 0
    Public Property ArbeitszeitWinterSa As Double
        Get
            Return _ArbeitszeitWinterSa
        End Get
        Set(value As Double)
            If value <> _ArbeitszeitWinterSa Then
                _ArbeitszeitWinterSa = value
                OnPropertyChanged(ArbeitszeitWinterSaPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No range is enforced here. Any Integer is stored, including zero and negative values.
    ''' </summary>
    Private _GPSTrackingInterval As Integer = 0
    Public Property GPSTrackingInterval As Integer
        Get
            Return _GPSTrackingInterval
        End Get
        Set(value As Integer)
            ' Integer comparison is exact. Writing the current value again, including the default
            ' 0, is ignored and raises no event.
            If value <> _GPSTrackingInterval Then
                _GPSTrackingInterval = value
                OnPropertyChanged(GPSTrackingIntervalPropertyName)
            End If
        End Set
    End Property

    Private _Pause_1 As String = ""
    Public Property Pause_1 As String
        Get
            Return _Pause_1
        End Get
        Set(value As String)
            ' Cuts to 5 characters, so "12:30:00" is stored as "12:30". The text format is not
            ' checked.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 5)
            ' Because the cut happens before the comparison, setting "12:30:45" while "12:30" is
            ' stored stores nothing new and raises no event. Padding is not trimmed, so " 9:00"
            ' and "9:00" are different values.
            If Not String.Equals(val, _Pause_1) Then
                _Pause_1 = val
                OnPropertyChanged(Pause_1PropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. Nothing here ties it to Pause_1 or rejects negative values.
    ''' </summary>
    Private _Pause_1_Dauer As Integer = 0
    Public Property Pause_1_Dauer As Integer
        Get
            Return _Pause_1_Dauer
        End Get
        Set(value As Integer)
            ' Pause_1_Dauer and Pause_1 are set separately. A duration can be non-zero while
            ' Pause_1 is "", and clearing Pause_1 does not reset the duration.
            If value <> _Pause_1_Dauer Then
                _Pause_1_Dauer = value
                OnPropertyChanged(Pause_1_DauerPropertyName)
            End If
        End Set
    End Property

    Private _Pause_2 As String = ""
    Public Property Pause_2 As String
        Get
            Return _Pause_2
        End Get
        Set(value As String)
            ' Same 5-character cut as Pause_1.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 5)
            ' Like Pause_1, the check runs after the cut. Two inputs that share their first five
            ' characters count as equal here.
            If Not String.Equals(val, _Pause_2) Then
                _Pause_2 = val
                OnPropertyChanged(Pause_2PropertyName)
            End If
        End Set
    End Property

    Private _Pause_2_Dauer As Integer = 0
    Public Property Pause_2_Dauer As Integer
        Get
            Return _Pause_2_Dauer
        End Get
        Set(value As Integer)
            If value <> _Pause_2_Dauer Then
                _Pause_2_Dauer = value
                OnPropertyChanged(Pause_2_DauerPropertyName)
            End If
        End Set
    End Property

    Private _Pause_3 As String = ""
    Public Property Pause_3 As String
        Get
            Return _Pause_3
        End Get
        Set(value As String)
            ' Same 5-character cut as Pause_1.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 5)
            ' Same truncate-then-compare order as Pause_1. Nothing orders the four break start
            ' texts relative to each other.
            If Not String.Equals(val, _Pause_3) Then
                _Pause_3 = val
                OnPropertyChanged(Pause_3PropertyName)
            End If
        End Set
    End Property

    Private _Pause_3_Dauer As Integer = 0
    Public Property Pause_3_Dauer As Integer
        Get
            Return _Pause_3_Dauer
        End Get
        Set(value As Integer)
            If value <> _Pause_3_Dauer Then
                _Pause_3_Dauer = value
                OnPropertyChanged(Pause_3_DauerPropertyName)
            End If
        End Set
    End Property

    Private _Pause_4 As String = ""
    Public Property Pause_4 As String
        Get
            Return _Pause_4
        End Get
        Set(value As String)
            ' Same 5-character cut as Pause_1.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 5)
            ' Pause_4 is the last break slot. The class has exactly four Pause text, _Dauer and
            ' _Abwaehlbar triples, and adding a fifth would need a new field, property, name
            ' constant and MaxLen.
            If Not String.Equals(val, _Pause_4) Then
                _Pause_4 = val
                OnPropertyChanged(Pause_4PropertyName)
            End If
        End Set
    End Property

    Private _Pause_4_Dauer As Integer = 0
    Public Property Pause_4_Dauer As Integer
        Get
            Return _Pause_4_Dauer
        End Get
        Set(value As Integer)
            ' Like the other durations, any Integer is kept, including negatives. The only effect
            ' of a set is the stored value plus one notification when it differs.
            If value <> _Pause_4_Dauer Then
                _Pause_4_Dauer = value
                OnPropertyChanged(Pause_4_DauerPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' PauseAuto is a plain flag. Its setter does not read or change any Pause_n, _Dauer or
    ''' _Abwaehlbar value.
    ''' </summary>
    Private _PauseAuto As Boolean = False
    Public Property PauseAuto As Boolean
        Get
            Return _PauseAuto
        End Get
        Set(value As Boolean)
            If value <> _PauseAuto Then
                _PauseAuto = value
                OnPropertyChanged(PauseAutoPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each _Abwaehlbar flag stands alone. It may be True while the matching Pause_n is "" and its
    ''' _Dauer is 0, because no setter checks the pairing.
    ''' </summary>
    Private _Pause_1_Abwaehlbar As Boolean = False
    Public Property Pause_1_Abwaehlbar As Boolean
        Get
            Return _Pause_1_Abwaehlbar
        End Get
        Set(value As Boolean)
            If value <> _Pause_1_Abwaehlbar Then
                _Pause_1_Abwaehlbar = value
                OnPropertyChanged(Pause_1_AbwaehlbarPropertyName)
            End If
        End Set
    End Property

    Private _Pause_2_Abwaehlbar As Boolean = False
    Public Property Pause_2_Abwaehlbar As Boolean
        Get
            Return _Pause_2_Abwaehlbar
        End Get
        Set(value As Boolean)
            If value <> _Pause_2_Abwaehlbar Then
                _Pause_2_Abwaehlbar = value
                OnPropertyChanged(Pause_2_AbwaehlbarPropertyName)
            End If
        End Set
    End Property

    Private _Pause_3_Abwaehlbar As Boolean = False
    Public Property Pause_3_Abwaehlbar As Boolean
        Get
            Return _Pause_3_Abwaehlbar
        End Get
        Set(value As Boolean)
            If value <> _Pause_3_Abwaehlbar Then
                _Pause_3_Abwaehlbar = value
                OnPropertyChanged(Pause_3_AbwaehlbarPropertyName)
            End If
        End Set
    End Property

    Private _Pause_4_Abwaehlbar As Boolean = False
    Public Property Pause_4_Abwaehlbar As Boolean
        Get
            Return _Pause_4_Abwaehlbar
        End Get
        Set(value As Boolean)
            If value <> _Pause_4_Abwaehlbar Then
                _Pause_4_Abwaehlbar = value
                OnPropertyChanged(Pause_4_AbwaehlbarPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Storing True here only records the flag and notifies. The setter itself removes nothing.
    ''' </summary>
    Private _ProjektDelete As Boolean = False
    Public Property ProjektDelete As Boolean
        Get
            Return _ProjektDelete
        End Get
        Set(value As Boolean)
            If value <> _ProjektDelete Then
                _ProjektDelete = value
                OnPropertyChanged(ProjektDeletePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No uniqueness or sign check is made. The default 0 is stored like any other value, so 0 does
    ''' not by itself tell whether a record number was ever assigned.
    ''' </summary>
    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No check keeps SommerStart before SommerEnde. Either may be Nothing on its own.
    ''' </summary>
    Private _SommerEnde? As Date = Nothing
    ''' <summary>
    ''' Two non-null values compare as full Date values, time of day included. Midnight and noon on
    ''' the same day count as different, and the later one is stored.
    ''' </summary>
    Public Property SommerEnde As Date?
        Get
            Return _SommerEnde
        End Get
        Set(value As Date?)
            ' When either side is Nothing, (value = _SommerEnde) yields Nothing and
            ' GetValueOrDefault returns False, so the branch runs. Clearing the date, setting it
            ' from Nothing, and even writing Nothing over Nothing all assign and raise the event.
            ' Only two equal non-null dates are skipped.
            If Not (value = _SommerEnde).GetValueOrDefault() Then
                ' Nothing is normalised before storing, so any time part on the incoming value is
                ' kept as given.
                _SommerEnde = value
                OnPropertyChanged(SommerEndePropertyName)
            End If
        End Set
    End Property

    Private _SommerStart? As Date = Nothing
    Public Property SommerStart As Date?
        Get
            Return _SommerStart
        End Get
        Set(value As Date?)
            ' Same Nothing handling as SommerEnde: any set where either side is Nothing raises the
            ' event.
            If Not (value = _SommerStart).GetValueOrDefault() Then
                ' Because a null on either side always takes this branch, repeatedly assigning
                ' Nothing keeps raising SommerStartPropertyName. Handlers on this name must
                ' tolerate repeated calls with no real change.
                _SommerStart = value
                OnPropertyChanged(SommerStartPropertyName)
            End If
        End Set
    End Property

    Private _UeberstundenLohnartNr As String = ""
    Public Property UeberstundenLohnartNr As String
        Get
            Return _UeberstundenLohnartNr
        End Get
        Set(value As String)
            ' Cuts to 4 characters, so "12345" is stored as "1234". Because the value is held as
            ' text, leading zeros such as "0012" are kept.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 4)
            ' The comparison runs on the cut value, so "12345" written while "1234" is stored
            ' raises nothing. Case and spaces are significant, so "1234 " differs from "1234".
            If Not String.Equals(val, _UeberstundenLohnartNr) Then
                _UeberstundenLohnartNr = val
                OnPropertyChanged(UeberstundenLohnartNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' ZeitLock is a stored flag only. No setter in this class checks it, so every property, this
    ''' one included, can still be changed while it is True.
    ''' </summary>
    Private _ZeitLock As Boolean = False
    Public Property ZeitLock As Boolean
        Get
            Return _ZeitLock
        End Get
        Set(value As Boolean)
            ' Like every Boolean property here, writing the current value again is a no-op. Only a
            ' real False/True flip assigns and notifies.
            If value <> _ZeitLock Then
                _ZeitLock = value
                OnPropertyChanged(ZeitLockPropertyName)
            End If
        End Set
    End Property

End Class

End Namespace
