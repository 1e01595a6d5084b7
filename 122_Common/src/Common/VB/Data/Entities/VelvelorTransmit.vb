' Holds one transmission record as properties that report their changes: two strings and three
' integers. Each setter compares the normalised value with the stored one and calls
' OnPropertyChanged with the matching name constant only when they differ.
Namespace Common.VB.Data.Entities
Public Class VelvelorTransmit
    Inherits Common.VB.Classes.PropertyChangedBase

    Public Const GUIDPropertyName As String = "GUID"
    Public Const KundePropertyName As String = "Kunde"
    Public Const LfdNrPropertyName As String = "LfdNr"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const WebDatumPropertyName As String = "WebDatum"

    Private _GUID As String = ""
    Public Property GUID As String
        Get
            Return _GUID
        End Get
        Set(value As String)
            ' Unlike the string setters in the other entity classes here, this one does no
            ' truncation; only Nothing is replaced by "", so any length is kept and Nothing is
            ' never read back.
            Dim val As String = If(value, "")
            ' The ordinal, case-sensitive comparison means "ab" replaced by "AB" counts as a
            ' change and notifies.
            If Not String.Equals(val, _GUID) Then
                _GUID = val
                OnPropertyChanged(GUIDPropertyName)
            End If
        End Set
    End Property

    Private _Kunde As String = ""
    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
            Dim val As String = If(value, "")
            If Not String.Equals(val, _Kunde) Then
                _Kunde = val
                OnPropertyChanged(KundePropertyName)
            End If
        End Set
    End Property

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

    ''' <summary>
    ''' WebDatum is a plain Integer, so the setter checks no date rules; any value, including the
    ''' initial 0, is stored as given and compared numerically.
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
