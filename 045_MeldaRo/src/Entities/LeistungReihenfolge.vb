' Holds a record with a number string and three integers, with change notification inherited from
' Common.Classes.PropertyChangedBase. Every setter returns early when the new value equals the
' stored one. Otherwise it stores the value and passes the matching public name constant to
' OnPropertyChanged, so only real changes are reported.
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices

Namespace Entities
Public Class LeistungReihenfolge
    Inherits Common.Classes.PropertyChangedBase

    Public Const BenutzerNrPropertyName As String  = "BenutzerNr"
    Private _BenutzerNr As Integer = 0
    Public Property BenutzerNr() As Integer
        Get
            Return Me._BenutzerNr
        End Get
        Set(ByVal value As Integer)
            ' Fields start at 0, so assigning 0 to a fresh instance raises no notification.
            If value = Me._BenutzerNr Then Return
            Me._BenutzerNr = value
            Me.OnPropertyChanged(BenutzerNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Max length for LeistNr
    ''' </summary>
    Public Const LeistNrMaxLen As Integer = 29
    Public Const LeistNrPropertyName As String  = "LeistNr"
    Private _LeistNr As String  = ""
    ''' <summary>
    ''' Leistungsnummer
    ''' </summary>
    Public Property LeistNr() As String 
        Get
            Return Me._LeistNr
        End Get
        Set(ByVal value As String )
            ' Nothing becomes empty and the input is cut to 29 characters before String.Equals
            ' runs, e.g. a 35-character value keeps its first 29, and re-assigning it leaves
            ' nothing changed.
            Dim newValue As String = Left(If(value, ""), LeistNrMaxLen)
            If String.Equals(newValue, Me._LeistNr) Then Return
            Me._LeistNr = newValue
            Me.OnPropertyChanged(LeistNrPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String  = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Property RecordNr() As Integer
        Get
            Return Me._RecordNr
        End Get
        Set(ByVal value As Integer)
            If value = Me._RecordNr Then Return
            Me._RecordNr = value
            Me.OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const ReihenfolgeNrPropertyName As String  = "ReihenfolgeNr"
    Private _ReihenfolgeNr As Integer = 0
    Public Property ReihenfolgeNr() As Integer
        Get
            Return Me._ReihenfolgeNr
        End Get
        Set(ByVal value As Integer)
            If value = Me._ReihenfolgeNr Then Return
            Me._ReihenfolgeNr = value
            Me.OnPropertyChanged(ReihenfolgeNrPropertyName)
        End Set
    End Property

End Class
End Namespace
