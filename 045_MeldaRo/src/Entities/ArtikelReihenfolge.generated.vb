' Holds one ordering record that links an article number and a user number to a position number,
' plus a record number. Each setter returns early when the new value equals the stored one, and
' otherwise stores it and calls the inherited OnPropertyChanged with the property's name constant,
' so notifications fire only on real changes.
Namespace Entities
Public Class ArtikelReihenfolge 
    Inherits Common.Classes.PropertyChangedBase
    Public Const ArtikelNrMaxLen As Integer = 20
    Public Const ArtikelNrPropertyName As String = "ArtikelNr"
    Private _ArtikelNr As String = ""
    Public Const BenutzerNrPropertyName As String = "BenutzerNr"
    Private _BenutzerNr As Integer = 0
    Public Const RecordNrPropertyName As String = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Const ReihenfolgeNrPropertyName As String = "ReihenfolgeNr"
    Private _ReihenfolgeNr As Integer = 0
    
    Public Property ArtikelNr() As String 
        Get
            Return _ArtikelNr
        End Get
        Set(value As String)
            ' Nothing is stored as empty text and anything past ArtikelNrMaxLen (20) is dropped
            ' before the equality check, so a 30-character value is kept as its first 20.
            Dim tempValue = Left(If(value, ""), ArtikelNrMaxLen)
            If String.Equals(tempValue, _ArtikelNr) Then Return
            _ArtikelNr = tempValue
            OnPropertyChanged(ArtikelNrPropertyName)
        End Set
    End Property
    
    Public Property BenutzerNr() As Integer 
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            If value = _BenutzerNr Then Return
            _BenutzerNr = value
            OnPropertyChanged(BenutzerNrPropertyName)
        End Set
    End Property
    
    Public Property RecordNr() As Integer 
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value = _RecordNr Then Return
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property
    
    Public Property ReihenfolgeNr() As Integer 
        Get
            Return _ReihenfolgeNr
        End Get
        Set(value As Integer)
            If value = _ReihenfolgeNr Then Return
            _ReihenfolgeNr = value
            OnPropertyChanged(ReihenfolgeNrPropertyName)
        End Set
    End Property
End Class
End Namespace
