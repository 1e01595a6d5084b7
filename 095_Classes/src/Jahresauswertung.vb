' Represents one month of a yearly evaluation: working days and target, absence and productive
' hours, each with its own tooltip text. Every setter except those of Monat and Jahr stores its
' value and then raises PropertyChanged through sendPropertyChanged, so a bound view updates only
' that column. The name string passed in each setter must match the property name exactly, or
' listeners will not recognise the change.
Imports System.ComponentModel

Public Class Jahresauswertung
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' These are auto-properties, so changing Monat or Jahr after binding raises no notification
    ''' and a bound view keeps the old value.
    ''' </summary>
    Public Property Monat As Integer
    Public Property Jahr As Integer

    Private _MonatName As String
    Public Property MonatName As String
        Get
            Return _MonatName
        End Get
        Set(value As String)
            _MonatName = value
            ' The event is raised after the field is assigned, so a handler that reads MonatName
            ' sees the new value.
            sendPropertyChanged("MonatName")
        End Set
    End Property

    Private _Arbeitstage As Integer
    Public Property Arbeitstage As Integer
        Get
            Return _Arbeitstage
        End Get
        Set(value As Integer)
            _Arbeitstage = value
            sendPropertyChanged("Arbeitstage")
        End Set
    End Property

    Private _StundenSoll As Double
    Public Property StundenSoll As Double
        Get
            Return _StundenSoll
        End Get
        Set(value As Double)
            _StundenSoll = value
            sendPropertyChanged("StundenSoll")
        End Set
    End Property

    Private _StundenFehlzeit As Double
    Public Property StundenFehlzeit As Double
        Get
            Return _StundenFehlzeit
        End Get
        Set(value As Double)
            _StundenFehlzeit = value
            sendPropertyChanged("StundenFehlzeit")
        End Set
    End Property

    Private _StundenProduktiv As Double
    Public Property StundenProduktiv As Double
        Get
            Return _StundenProduktiv
        End Get
        Set(value As Double)
            _StundenProduktiv = value
            sendPropertyChanged("StundenProduktiv")
        End Set
    End Property

    ''' <summary>
    ''' Tooltip texts send their own notifications, so hover text can change without touching the
    ''' matching number.
    ''' </summary>
    Private _ToolTipArbeitstage As String
    Public Property ToolTipArbeitstage As String
        Get
            Return _ToolTipArbeitstage
        End Get
        Set(value As String)
            _ToolTipArbeitstage = value
            sendPropertyChanged("ToolTipArbeitstage")
        End Set
    End Property

    Private _ToolTipStundenSoll As String
    Public Property ToolTipStundenSoll As String
        Get
            Return _ToolTipStundenSoll
        End Get
        Set(value As String)
            _ToolTipStundenSoll = value
            sendPropertyChanged("ToolTipStundenSoll")
        End Set
    End Property

    Private _ToolTipStundenFehlzeiten As String
    Public Property ToolTipStundenFehlzeiten As String
        Get
            Return _ToolTipStundenFehlzeiten
        End Get
        Set(value As String)
            _ToolTipStundenFehlzeiten = value
            sendPropertyChanged("ToolTipStundenFehlzeiten")
        End Set
    End Property

    Private _ToolTipStundenProduktiv As String
    Public Property ToolTipStundenProduktiv As String
        Get
            Return _ToolTipStundenProduktiv
        End Get
        Set(value As String)
            _ToolTipStundenProduktiv = value
            sendPropertyChanged("ToolTipStundenProduktiv")
        End Set
    End Property

    ''' <summary>
    ''' Declared with the interface's signature so that bindings watching INotifyPropertyChanged
    ''' receive the notifications raised here.
    ''' </summary>
    Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Because it is Friend and Overridable, subclasses in the same assembly can intercept or
    ''' extend notifications; RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Friend Overridable Sub sendPropertyChanged(ByVal sProp As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(sProp))
    End Sub

End Class
