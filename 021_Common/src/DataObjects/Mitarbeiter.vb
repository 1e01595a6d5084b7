' Holds four bindable values whose setters compare the incoming value with the stored one and only
' then store it and call OnPropertyChanged with the matching name constant. The string setters
' first turn Nothing into an empty string, and Name1 and Nummer also cut it to their maximum
' length.
Imports Common.VB.Classes

Namespace DataObjects
''' <summary>
''' Change-notifying employee record. Unchanged values raise no PropertyChanged. Name1 is cut to 40
''' characters and Nummer to 4, while Display has no length limit.
''' </summary>
Public Class Mitarbeiter
    Inherits PropertyChangedBase

    ''' <summary>
    ''' OnPropertyChanged receives this constant, so listeners can compare against it rather than a
    ''' literal.
    ''' </summary>
    Public Const Name1PropertyName As String = "Name1"
    Public Const Name1MaxLen As Integer = 40
    ''' <summary>
    ''' Starting at "" means the getter never returns Nothing.
    ''' </summary>
    Private _Name1 As String = ""
    Public Property Name1() As String
        Get
            Return _Name1
        End Get
        Set(ByVal value As String)
            ' A 45-character value keeps its first 40. Setting it again with a different tail
            ' raises nothing, because the cut result matches.
            Dim new_Name1 = Left(If(value, ""), Name1MaxLen)
            ' String.Equals is ordinal and case-sensitive, so changing "ab" to "AB" counts as a
            ' change.
            If String.Equals(new_Name1, _Name1) Then Return
            _Name1 = new_Name1
            OnPropertyChanged(Name1PropertyName)
        End Set
    End Property
    Public Const NummerPropertyName As String = "Nummer"
    Public Const NummerMaxLen As Integer = 4
    Private _Nummer As String = ""
    Public Property Nummer() As String
        Get
            Return _Nummer
        End Get
        Set(ByVal value As String)
            ' For example, "12345" is stored as "1234".
            Dim new_Nummer = Left(If(value, ""), NummerMaxLen)
            If String.Equals(new_Nummer, _Nummer) Then Return
            _Nummer = new_Nummer
            OnPropertyChanged(NummerPropertyName)
        End Set
    End Property
    Public Const IndexPropertyName As String = "Index"
    Private _Index As Integer = 0
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            ' There is no range check. Because the start value is zero, setting 0 on a new object
            ' raises nothing.
            If value = _Index Then Return
            _Index = value
            OnPropertyChanged(IndexPropertyName)
        End Set
    End Property
    Public Const DisplayPropertyName As String = "Display"
    Private _Display As String = String.Empty
    Public Property Display() As String
        Get
            Return _Display
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "". No truncation is applied to Display.
            Dim new_Display = If(value, "")
            If String.Equals(new_Display, _Display) Then Return
            _Display = new_Display
            OnPropertyChanged(DisplayPropertyName)
        End Set
    End Property

End Class
End Namespace
