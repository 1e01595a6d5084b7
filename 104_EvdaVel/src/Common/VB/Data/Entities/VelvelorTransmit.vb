' Holds one transmission record: a record number, a GUID kept as text, a customer, a running
' number, and a web date stored as an Integer. Each setter stores its value and calls
' OnPropertyChanged with the matching name constant only when the value changes.
Namespace Common.VB.Data.Entities
Public Class VelvelorTransmit
    Inherits Common.VB.Classes.PropertyChangedBase

    Public Const RecordNrPropertyName = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Const GUIDPropertyName = "GUID"
    Private _GUID As String = ""
    Public Property GUID As String
        Get
            Return _GUID
        End Get
        Set(value As String)
            ' Only Nothing is normalised, to an empty string. GUID is neither cut nor checked for
            ' format, so any text is stored as given and compared ordinally.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _GUID) Then
                _GUID = e
                OnPropertyChanged(GUIDPropertyName)
            End If
        End Set
    End Property

    Public Const KundePropertyName = "Kunde"
    Private _Kunde As String = ""
    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
            ' Kunde gets the same handling as GUID, with no length limit, so long customer text is
            ' kept in full.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _Kunde) Then
                _Kunde = e
                OnPropertyChanged(KundePropertyName)
            End If
        End Set
    End Property

    Public Const LfdNrPropertyName = "LfdNr"
    Private _LfdNr As Integer = 0
    Public Property LfdNr As Integer
        Get
            Return _LfdNr
        End Get
        Set(value As Integer)
            If value <> _LfdNr Then
                _LfdNr = value
                OnPropertyChanged(LfdNrPropertyName)
            End If
        End Set
    End Property

    Public Const WebDatumPropertyName = "WebDatum"
    ''' <summary>
    ''' This is an Integer, not a Date. The setter compares numerically and does no conversion or
    ''' range check.
    ''' </summary>
    Private _WebDatum As Integer = 0
    Public Property WebDatum As Integer
        Get
            Return _WebDatum
        End Get
        Set(value As Integer)
            If value <> _WebDatum Then
                _WebDatum = value
                OnPropertyChanged(WebDatumPropertyName)
            End If
        End Set
    End Property
End Class
End Namespace
