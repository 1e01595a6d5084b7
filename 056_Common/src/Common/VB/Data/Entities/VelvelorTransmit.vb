' Holds one record of five values (a GUID, a customer string and three integers) and calls the
' inherited OnPropertyChanged with the matching name constant only when a setter receives a value
' different from the stored one. String setters turn Nothing into an empty string before
' comparing, so the string properties never return Nothing.
Imports Common.VB.Classes
Namespace Common.VB.Data.Entities
''' <summary>
''' Transmitspeicher zum Übertragen von positionen mittels eines TCPClient
''' </summary>
Public Class VelvelorTransmit
    Inherits PropertyChangedBase

#Region "Property names"
    ''' <summary>
    ''' Namen der Spalten
    ''' </summary>
    Public Const GUIDPropertyName As String = "GUID"
    ''' <summary>
    ''' Each setter passes its constant as the changed name, so the text must stay equal to the
    ''' property name.
    ''' </summary>
    Public Const KundePropertyName As String = "Kunde"
    Public Const LfdNrPropertyName As String = "LfdNr"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const WebDatumPropertyName As String = "WebDatum"

#End Region


#Region "Public Eigenschaften"
    '''<summary>
    '''GUID wie in der jeweiligen KopfTabelle angegeben
    '''</summary>
    Public Property GUID() As String
        Get
            Return Me._GUID
        End Get
        Set
            ' Nothing is stored as an empty string, so assigning Nothing to a field that already
            ' holds "" raises no notification.
            Value = If(Value, "")
            ' The comparison is ordinal and case-sensitive, so changing "abc" to "ABC" counts as a
            ' change and notifies.
            If Not String.Equals(Me._GUID, Value) Then
                Me._GUID = Value
                OnPropertyChanged(GUIDPropertyName)
            End If
        End Set
    End Property

    Public Property Kunde() As String
        Get
            Return Me._Kunde
        End Get
        Set
            Value = If(Value, "")
            If Not String.Equals(Me._Kunde, Value) Then
                Me._Kunde = Value
                OnPropertyChanged(KundePropertyName)
            End If
        End Set
    End Property

    Public Property LfdNr() As Integer
        Get
            Return Me._LfdNr
        End Get
        Set
            ' On a new instance the field starts at 0, so setting LfdNr to 0 raises no
            ' notification.
            If Value <> Me._LfdNr Then
                Me._LfdNr = Value
                OnPropertyChanged(LfdNrPropertyName)
            End If
        End Set
    End Property

    Public Property RecordNr() As Integer
        Get
            Return Me._RecordNr
        End Get
        Set
            If Value <> Me._RecordNr Then
                Me._RecordNr = Value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Property WebDatum() As Integer
        Get
            Return Me._WebDatum
        End Get
        Set
            ' WebDatum is held as an Integer, not a date type, and follows the same change-only
            ' rule.
            If Value <> Me._WebDatum Then
                Me._WebDatum = Value
                OnPropertyChanged(WebDatumPropertyName)
            End If
        End Set
    End Property
#End Region


#Region "Private properties"
    ''' <summary>
    ''' GUID wie in der jeweiligen KopfTabelle angegeben
    ''' </summary>
    Private _GUID As String = ""

    Private _Kunde As String = ""

    Private _LfdNr As Integer = 0

    Private _RecordNr As Integer = 0

    Private _WebDatum As Integer = 0

#End Region


End Class
End Namespace
