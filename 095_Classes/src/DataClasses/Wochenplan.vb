' Holds one text per weekday, Montag through Sonntag, as seven independent String properties.
' Although the class inherits PropertyChangedBase, its setters only assign and never call
' OnPropertyChanged, so bound views are not told about changes. Unset days stay Nothing because
' the fields have no initializers.
Imports Common.VB.Classes

Namespace DataClasses
Public Class Wochenplan
    Inherits PropertyChangedBase

    Private _Montag As String

    ''' <summary>
    ''' Assigns without comparing to the old value and without raising a notification; the other six
    ''' day properties work the same way.
    ''' </summary>
    Public Property Montag As String
        Get
            Return _Montag
        End Get
        Set(value As String)
            _Montag = value
        End Set
    End Property

    Private _Dienstag As String

    Public Property Dienstag As String
        Get
            Return _Dienstag
        End Get
        Set(value As String)
            _Dienstag = value
        End Set
    End Property

    Private _Mittwoch As String

    Public Property Mittwoch As String
        Get
            Return _Mittwoch
        End Get
        Set(value As String)
            _Mittwoch = value
        End Set
    End Property

    Private _Donnerstag As String

    Public Property Donnerstag As String
        Get
            Return _Donnerstag
        End Get
        Set(value As String)
            _Donnerstag = value
        End Set
    End Property

    Private _Freitag As String

    Public Property Freitag As String
        Get
            Return _Freitag
        End Get
        Set(value As String)
            _Freitag = value
        End Set
    End Property

    Private _Samstag As String

    Public Property Samstag As String
        Get
            Return _Samstag
        End Get
        Set(value As String)
            _Samstag = value
        End Set
    End Property

    Private _Sonntag As String

    Public Property Sonntag As String
        Get
            Return _Sonntag
        End Get
        Set(value As String)
            _Sonntag = value
        End Set
    End Property

End Class
End Namespace
