' Holds one AuftragBestand record as a bindable object with nine properties, each backed by a
' field and a public name constant. Every setter stores the value and raises PropertyChanged only
' when the value actually changes. The constructor fills the fields directly, so a new instance
' starts with empty strings, False and zero numbers without firing any notification.
Imports Common.VB.Classes

Namespace DataClasses
Public Class AuftragBestand
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Strings start as "" rather than Nothing, and writing the fields directly bypasses the
    ''' setters, so construction raises no PropertyChanged.
    ''' </summary>
    Public Sub New()
        _PrjNr = ""
        _Reparatur = False
        _Suchbegriff = ""
        _SummeAuftrag = 0
        _StundenSoll = 0
        _StundenIst = 0
        _Lohnwerte = 0
        _Bauleiter = ""
        _Projektart = ""
    End Sub

#Region "Public properties"

    ''' <summary>
    ''' Passed to OnPropertyChanged and public, so handlers can compare event names against it; each
    ''' such constant must equal its property name, or subscribers filtering on it miss the change.
    ''' </summary>
    Public Const PrjNrPropertyName As String = "PrjNr"
    Private _PrjNr As String
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' VB's = on strings treats Nothing and "" as equal, so assigning Nothing while the
            ' field holds "" returns early and leaves "" in place, with no notification.
            If value = _PrjNr Then Return
            _PrjNr = value
            OnPropertyChanged(PrjNrPropertyName)
        End Set
    End Property

    Public Const ReparaturPropertyName As String = "Reparatur"
    Private _Reparatur As Boolean
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            ' Same guard for a Boolean: only a real flip stores the value and raises the event.
            If _Reparatur = value Then Return
            _Reparatur = value
            OnPropertyChanged(ReparaturPropertyName)
        End Set
    End Property

    Public Const SuchbegriffPropertyName As String = "Suchbegriff"
    Private _Suchbegriff As String
    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            If value = _Suchbegriff Then Return
            _Suchbegriff = value
            OnPropertyChanged(SuchbegriffPropertyName)
        End Set
    End Property

    Public Const SummeAuftragPropertyName As String = "SummeAuftrag"
    Private _SummeAuftrag As Double
    Public Property SummeAuftrag As Double
        Get
            Return _SummeAuftrag
        End Get
        Set(value As Double)
            ' Double uses plain equality. NaN never equals the stored value, so assigning NaN
            ' always stores and notifies, even when NaN is already stored, while 0.0 and -0.0
            ' count as equal, so switching between them is skipped.
            If value = _SummeAuftrag Then Return
            _SummeAuftrag = value
            OnPropertyChanged(SummeAuftragPropertyName)
        End Set
    End Property

    Public Const StundenSollPropertyName As String = "StundenSoll"
    Private _StundenSoll As Double
    Public Property StundenSoll As Double
        Get
            Return _StundenSoll
        End Get
        Set(value As Double)
            If value = _StundenSoll Then Return
            _StundenSoll = value
            OnPropertyChanged(StundenSollPropertyName)
        End Set
    End Property

    Public Const StundenIstPropertyName As String = "StundenIst"
    Private _StundenIst As Double
    Public Property StundenIst As Double
        Get
            Return _StundenIst
        End Get
        Set(value As Double)
            If value = _StundenIst Then Return
            _StundenIst = value
            OnPropertyChanged(StundenIstPropertyName)
        End Set
    End Property

    Public Const LohnwertePropertyName As String = "Lohnwerte"
    Private _Lohnwerte As Double
    Public Property Lohnwerte As Double
        Get
            Return _Lohnwerte
        End Get
        Set(value As Double)
            If value = _Lohnwerte Then Return
            _Lohnwerte = value
            OnPropertyChanged(LohnwertePropertyName)
        End Set
    End Property

    Public Const BauleiterPropertyName As String = "Bauleiter"
    Private _Bauleiter As String
    Public Property Bauleiter As String
        Get
            Return _Bauleiter
        End Get
        Set(value As String)
            If value = _Bauleiter Then Return
            _Bauleiter = value
            OnPropertyChanged(BauleiterPropertyName)
        End Set
    End Property

    Public Const ProjektartPropertyName As String = "Projektart"
    Private _Projektart As String
    Public Property Projektart As String
        Get
            Return _Projektart
        End Get
        Set(value As String)
            If value = _Projektart Then Return
            _Projektart = value
            OnPropertyChanged(ProjektartPropertyName)
        End Set
    End Property

#End Region


End Class
End Namespace
