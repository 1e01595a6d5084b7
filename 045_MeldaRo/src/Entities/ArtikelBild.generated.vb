' Holds one article-image record as four properties whose setters store the new value and call the
' inherited OnPropertyChanged with the matching name constant, but only when the stored value
' actually changes. String fields start empty, so the getters never return Nothing unless Notizen
' is set to it.
Namespace Entities
Public Class ArtikelBild 
    Inherits Common.Classes.PropertyChangedBase
    Public Const ArtikelNrMaxLen As Integer = 20
    Public Const ArtikelNrPropertyName As String = "ArtikelNr"
    Private _ArtikelNr As String = ""
    Public Const BildPfadMaxLen As Integer = 255
    Public Const BildPfadPropertyName As String = "BildPfad"
    Private _BildPfad As String = ""
    Public Const NotizenPropertyName As String = "Notizen"
    Private _Notizen As String = ""
    Public Const RecordNrPropertyName As String = "RecordNr"
    Private _RecordNr As Integer = 0
    
    Public Property ArtikelNr() As String 
        Get
            Return _ArtikelNr
        End Get
        Set(value As String)
            ' Nothing becomes empty, then the text is cut to 20 characters; a 25-character number
            ' keeps its first 20, and re-setting one that differs only after position 20 raises no
            ' notification.
            Dim tempValue = Left(If(value, ""), ArtikelNrMaxLen)
            If String.Equals(tempValue, _ArtikelNr) Then Return
            _ArtikelNr = tempValue
            OnPropertyChanged(ArtikelNrPropertyName)
        End Set
    End Property
    
    Public Property BildPfad() As String 
        Get
            Return _BildPfad
        End Get
        Set(value As String)
            Dim tempValue = Left(If(value, ""), BildPfadMaxLen)
            If String.Equals(tempValue, _BildPfad) Then Return
            _BildPfad = tempValue
            OnPropertyChanged(BildPfadPropertyName)
        End Set
    End Property
    
    Public Property Notizen() As String 
        Get
            Return _Notizen
        End Get
        Set(value As String)
            ' Unlike the other strings, this setter neither replaces Nothing nor shortens the
            ' text, and VB's = treats Nothing and empty text as equal, so switching between them
            ' raises no notification.
            If value = _Notizen Then Return
            _Notizen = value
            OnPropertyChanged(NotizenPropertyName)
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
End Class
End Namespace
