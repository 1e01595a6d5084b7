' Bindable record for a device's booking state (alarm, check-in and check-out times, order,
' project, notes, repair and lock flags) that raises change notifications through the inherited
' OnPropertyChanged. Each setter skips the notification when the new value equals the stored one.
' The string setters turn Nothing into an empty string and cut the text to the matching MaxLen
' constant before comparing and storing.
Imports Common.VB.Classes

Namespace DataObjects
Public Class GeräteVerwaltung
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Each property has a public name constant passed to OnPropertyChanged, so listeners can
    ''' compare against it instead of a literal.
    ''' </summary>
    Public Const AlarmPropertyName As String = "Alarm"
    Private _Alarm As Date? = Nothing
    Public Property Alarm() As Date?
        Get
            Return _Alarm
        End Get
        Set(ByVal value As Date?)
            ' With nullable dates, = yields Nothing when either side is Nothing, and If treats
            ' that as not equal; so setting Nothing over Nothing, or a date over Nothing, always
            ' stores and notifies.
            If value = _Alarm Then Return
            _Alarm = value
            OnPropertyChanged(AlarmPropertyName)
        End Set
    End Property
    Public Const AuftragPropertyName As String = "Auftrag"
    Public Const AuftragMaxLen As Integer = 15
    Private _Auftrag As String = ""
    Public Property Auftrag() As String
        Get
            Return _Auftrag
        End Get
        Set(ByVal value As String)
            ' Left keeps at most 15 characters: a 20-character order is stored as its first 15, a
            ' shorter one unchanged, and Nothing as an empty string.
            Dim new_Auftrag = Left(If(value, ""), AuftragMaxLen)
            ' The comparison is ordinal and case-sensitive on the truncated text, so assigning a
            ' longer string whose first 15 characters match the stored value raises no
            ' notification.
            If String.Equals(new_Auftrag, _Auftrag) Then Return
            _Auftrag = new_Auftrag
            OnPropertyChanged(AuftragPropertyName)
        End Set
    End Property
    Public Const CheckInPropertyName As String = "CheckIn"
    Private _CheckIn As Date? = Nothing
    Public Property CheckIn() As Date?
        Get
            Return _CheckIn
        End Get
        Set(ByVal value As Date?)
            If value = _CheckIn Then Return
            _CheckIn = value
            OnPropertyChanged(CheckInPropertyName)
        End Set
    End Property
    Public Const CheckOutPropertyName As String = "CheckOut"
    Private _CheckOut As Date? = Nothing
    Public Property CheckOut() As Date?
        Get
            Return _CheckOut
        End Get
        Set(ByVal value As Date?)
            If value = _CheckOut Then Return
            _CheckOut = value
            OnPropertyChanged(CheckOutPropertyName)
        End Set
    End Property
    Public Const FM_IndexPropertyName As String = "FM_Index"
    Private _FM_Index As Integer = 0
    Public Property FM_Index() As Integer
        Get
            Return _FM_Index
        End Get
        Set(ByVal value As Integer)
            If value = _FM_Index Then Return
            _FM_Index = value
            OnPropertyChanged(FM_IndexPropertyName)
        End Set
    End Property
    Public Const GUIDPropertyName As String = "GUID"
    Public Const GUIDMaxLen As Integer = 50
    Private _GUID As String = ""
    Public Property GUID() As String
        Get
            Return Me._GUID
        End Get
        Set(ByVal value As String)
            Dim new_GUID = Left(If(value, ""), GUIDMaxLen)
            If String.Equals(new_GUID, Me._GUID) Then Return
            Me._GUID = new_GUID
            OnPropertyChanged(GUIDPropertyName)
        End Set
    End Property
    Public Const NotizenPropertyName As String = "Notizen"
    Public Const NotizenMaxLen As Integer = 100
    Private _Notizen As String = ""
    Public Property Notizen() As String
        Get
            Return _Notizen
        End Get
        Set(ByVal value As String)
            Dim new_Notizen = Left(If(value, ""), NotizenMaxLen)
            If String.Equals(new_Notizen, _Notizen) Then Return
            _Notizen = new_Notizen
            OnPropertyChanged(NotizenPropertyName)
        End Set
    End Property
    Public Const NummerPropertyName As String = "Nummer"
    Public Const NummerMaxLen As Integer = 10
    Private _Nummer As String = ""
    ''' <summary>
    ''' Here Nummer is text limited to 10 characters, while Gerät.Nummer is an Integer.
    ''' </summary>
    Public Property Nummer() As String
        Get
            Return _Nummer
        End Get
        Set(ByVal value As String)
            Dim new_Nummer = Left(If(value, ""), NummerMaxLen)
            If String.Equals(new_Nummer, _Nummer) Then Return
            _Nummer = new_Nummer
            OnPropertyChanged(NummerPropertyName)
        End Set
    End Property
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const PrjNrMaxLen As Integer = 8
    Private _PrjNr As String = ""
    Public Property PrjNr() As String
        Get
            Return _PrjNr
        End Get
        Set(ByVal value As String)
            ' With the 8-character cap, a longer project number loses its tail without any error.
            Dim new_PrjNr = Left(If(value, ""), PrjNrMaxLen)
            If String.Equals(new_PrjNr, _PrjNr) Then Return
            _PrjNr = new_PrjNr
            OnPropertyChanged(PrjNrPropertyName)
        End Set
    End Property
    Public Const ReparaturPropertyName As String = "Reparatur"
    Private _Reparatur As Boolean = False
    Public Property Reparatur() As Boolean
        Get
            Return _Reparatur
        End Get
        Set(ByVal value As Boolean)
            ' Boolean setters compare directly; no Nothing case arises, so assigning the same flag
            ' again stays silent.
            If value = _Reparatur Then Return
            _Reparatur = value
            OnPropertyChanged(ReparaturPropertyName)
        End Set
    End Property
    Public Const SperrePropertyName As String = "Sperre"
    Private _Sperre As Boolean = False
    Public Property Sperre() As Boolean
        Get
            Return _Sperre
        End Get
        Set(ByVal value As Boolean)
            If value = _Sperre Then Return
            _Sperre = value
            OnPropertyChanged(SperrePropertyName)
        End Set
    End Property

End Class
End Namespace
