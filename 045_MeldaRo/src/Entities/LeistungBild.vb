' Holds a record with a path string, a number string, free notes and an integer record number,
' with change notification inherited from Common.Classes.PropertyChangedBase. Each setter
' normalises its input and compares it with the stored field. Only when they differ does it store
' the value and pass the matching public name constant to OnPropertyChanged, so a repeated
' assignment of the same value makes no call.
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices

Namespace Entities
''' <summary>
''' Leistungsbilder
''' </summary>
Public Class LeistungBild
    Inherits Common.Classes.PropertyChangedBase

    ''' <summary>
    ''' Max length for BildPfad
    ''' </summary>
    Public Const BildPfadMaxLen As Integer = 255
    Public Const BildPfadPropertyName As String  = "BildPfad"
    Private _BildPfad As String  = ""
    ''' <summary>
    ''' BildPfad
    ''' </summary>
    Public Property BildPfad() As String 
        Get
            Return Me._BildPfad
        End Get
        Set(ByVal value As String )
            ' Nothing becomes an empty string and the value is cut to 255 characters before the
            ' comparison, so a 300-character path whose first 255 characters match the stored one
            ' raises no notification.
            Dim newValue As String = Left(If(value, ""), BildPfadMaxLen)
            If String.Equals(newValue, Me._BildPfad) Then Return
            Me._BildPfad = newValue
            Me.OnPropertyChanged(BildPfadPropertyName)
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
            Dim newValue As String = Left(If(value, ""), LeistNrMaxLen)
            If String.Equals(newValue, Me._LeistNr) Then Return
            Me._LeistNr = newValue
            Me.OnPropertyChanged(LeistNrPropertyName)
        End Set
    End Property

    Public Const NotizenPropertyName As String  = "Notizen"
    Private _Notizen As String  = ""
    ''' <summary>
    ''' Notizen
    ''' </summary>
    Public Property Notizen() As String 
        Get
            Return Me._Notizen
        End Get
        Set(ByVal value As String )
            ' Notizen has no length limit and no Nothing handling; VB's = treats Nothing and "" as
            ' equal, so assigning Nothing to a new instance is ignored.
            If value = Me._Notizen Then Return
            Me._Notizen = value
            Me.OnPropertyChanged(NotizenPropertyName)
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

End Class
End Namespace
