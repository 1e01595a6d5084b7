' Holds one planning record as bindable properties: text fields, flags, integer values, a required
' date and an optional date. Text setters cut input with Left to their MaxLen constant, while
' value setters compare directly. Each setter calls the inherited OnPropertyChanged with its name
' constant only when the stored field actually changes. No property reads or changes another, so
' they can be set in any order. The GUID-named fields are plain strings, checked for length but
' not format.
Namespace Common.VB.Data.Entities
Public Class PlanProjektdaten
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Limits range from 1 for Typ to 100 for Bezeichnung and are enforced by the setters. A value
    ''' read back can therefore be shorter than what was assigned, so callers comparing input with a
    ''' property must apply the same cut.
    ''' </summary>
    Public Const BezeichnungMaxLen As Integer = 100
    Public Const BezeichnungPropertyName As String = "Bezeichnung"

    Public Const BLPropertyName As String = "BL"

    Public Const BZPGUIDMaxLen As Integer = 50
    Public Const BZPGUIDPropertyName As String = "BZPGUID"

    Public Const DatumPropertyName As String = "Datum"

    Public Const DauerPropertyName As String = "Dauer"

    Public Const FM_IndexPropertyName As String = "FM_Index"

    Public Const GUIDMaxLen As Integer = 50
    Public Const GUIDPropertyName As String = "GUID"

    Public Const NMPropertyName As String = "NM"

    Public Const NummerMaxLen As Integer = 10
    Public Const NummerPropertyName As String = "Nummer"

    Public Const PlanerEditPropertyName As String = "PlanerEdit"

    Public Const PrjNrMaxLen As Integer = 8
    Public Const PrjNrPropertyName As String = "PrjNr"

    Public Const ReparaturPropertyName As String = "Reparatur"

    Public Const StdPrjIndexPropertyName As String = "StdPrjIndex"

    Public Const TLPropertyName As String = "TL"

    Public Const TypMaxLen As Integer = 1
    Public Const TypPropertyName As String = "Typ"

    Public Const VMPropertyName As String = "VM"

    Private _Bezeichnung As String = ""

    Private _BL As Boolean = False

    Private _BZPGUID As String = ""

    ''' <summary>
    ''' Datum has no initializer, so a new object reports Date.MinValue, the default of Date, until
    ''' it is assigned. Unlike PlanerEdit, it can never be Nothing.
    ''' </summary>
    Private _Datum As Date

    Private _Dauer As Integer = 0

    Private _FM_Index As Integer = 0

    Private _GUID As String = ""

    Private _NM As Boolean = False
    Private _Nummer As String = ""
    ''' <summary>
    ''' The field is nullable, so Nothing is a valid state distinct from every date, and it stays
    ''' Nothing until assigned.
    ''' </summary>
    Private _PlanerEdit As Date?
    Private _PrjNr As String = ""
    Private _Reparatur As Boolean = False

    Private _StdPrjIndex As Integer = 0

    Private _TL As Boolean = False
    Private _Typ As String = ""

    Private _VM As Boolean = False

    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set
            ' A 120-character input stores only its first 100 characters, and Nothing becomes an
            ' empty string through Left.
            Dim str As String = Left(Value, BezeichnungMaxLen)
            If String.Equals(str, _Bezeichnung) = False Then
                _Bezeichnung = str
                OnPropertyChanged(BezeichnungPropertyName)
            End If
        End Set
    End Property

    Public Property BL As Boolean
        Get
            Return _BL
        End Get
        Set
            If Value <> _BL Then
                _BL = Value
                OnPropertyChanged(BLPropertyName)
            End If
        End Set
    End Property

    Public Property BZPGUID As String
        Get
            Return _BZPGUID
        End Get
        Set
            ' Only length is checked: any text is accepted and cut to 50 characters.
            Dim str As String = Left(Value, BZPGUIDMaxLen)
            If String.Equals(str, _BZPGUID) = False Then
                _BZPGUID = str
                OnPropertyChanged(BZPGUIDPropertyName)
            End If
        End Set
    End Property

    Public Property Datum As Date
        Get
            Return _Datum
        End Get
        Set
            ' Dates compare by value, so re-assigning the same moment does not notify.
            If Value <> _Datum Then
                _Datum = Value
                OnPropertyChanged(DatumPropertyName)
            End If
        End Set
    End Property

    Public Property Dauer As Integer
        Get
            Return _Dauer
        End Get
        Set
            ' Integer setters accept any value, including zero and negatives. Only equality with
            ' the stored value suppresses the notification.
            If Value <> _Dauer Then
                _Dauer = Value
                OnPropertyChanged(DauerPropertyName)
            End If
        End Set
    End Property

    Public Property FM_Index As Integer
        Get
            Return _FM_Index
        End Get
        Set
            If Value <> _FM_Index Then
                _FM_Index = Value
                OnPropertyChanged(FM_IndexPropertyName)
            End If
        End Set
    End Property

    Public Property GUID As String
        Get
            Return _GUID
        End Get
        Set
            Dim str As String = Left(Value, GUIDMaxLen)
            If String.Equals(str, _GUID) = False Then
                _GUID = str
                OnPropertyChanged(GUIDPropertyName)
            End If
        End Set
    End Property

    Public Property NM As Boolean
        Get
            Return _NM
        End Get
        Set
            If Value <> _NM Then
                _NM = Value
                OnPropertyChanged(NMPropertyName)
            End If
        End Set
    End Property

    Public Property Nummer As String
        Get
            Return _Nummer
        End Get
        Set
            Dim str As String = Left(Value, NummerMaxLen)
            If String.Equals(str, _Nummer) = False Then
                _Nummer = str
                OnPropertyChanged(NummerPropertyName)
            End If
        End Set
    End Property

    Public Property PlanerEdit As Date?
        Get
            Return _PlanerEdit
        End Get
        Set
            ' Visual Basic lifts = over nullable dates. When either side is Nothing, the
            ' comparison yields Nothing, which If treats as false. So any assignment involving
            ' Nothing, including Nothing over Nothing, stores the value and notifies. Two equal
            ' dates exit without notifying.
            If Value = _PlanerEdit Then Exit Property
            _PlanerEdit = Value
            OnPropertyChanged(PlanerEditPropertyName)
        End Set
    End Property

    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set
            ' Example: "123456789" is cut to "12345678". Assigning "1234567890" afterward cuts to
            ' the same text and raises nothing.
            Dim str As String = Left(Value, PrjNrMaxLen)
            If String.Equals(str, _PrjNr) = False Then
                _PrjNr = str
                OnPropertyChanged(PrjNrPropertyName)
            End If
        End Set
    End Property

    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set
            If Value <> _Reparatur Then
                _Reparatur = Value
                OnPropertyChanged(ReparaturPropertyName)
            End If
        End Set
    End Property

    Public Property StdPrjIndex As Integer
        Get
            Return _StdPrjIndex
        End Get
        Set
            If Value <> _StdPrjIndex Then
                _StdPrjIndex = Value
                OnPropertyChanged(StdPrjIndexPropertyName)
            End If
        End Set
    End Property

    Public Property TL As Boolean
        Get
            Return _TL
        End Get
        Set
            If Value <> _TL Then
                _TL = Value
                OnPropertyChanged(TLPropertyName)
            End If
        End Set
    End Property

    Public Property Typ As String
        Get
            Return _Typ
        End Get
        Set
            ' Only the first character is kept: "AB" stores "A", and an empty or Nothing input
            ' stores an empty string.
            Dim str As String = Left(Value, TypMaxLen)
            If String.Equals(str, _Typ) = False Then
                _Typ = str
                OnPropertyChanged(TypPropertyName)
            End If
        End Set
    End Property

    Public Property VM As Boolean
        Get
            Return _VM
        End Get
        Set
            If Value <> _VM Then
                _VM = Value
                OnPropertyChanged(VMPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
