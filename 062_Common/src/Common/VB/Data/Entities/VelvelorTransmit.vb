' Holds one transmission record as an entity that reports property changes through the inherited
' OnPropertyChanged. Each setter compares the new value with the stored field and only on a
' difference stores it and passes the matching name constant; string setters first turn Nothing
' into an empty string. No value is truncated or range-checked.
Option Strict On
Option Explicit On
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Entities

Public Class VelvelorTransmit
    Inherits PropertyChangedBase

    Public Const GUIDPropertyName As String = "GUID"
    Public Const KundePropertyName As String = "Kunde"
    Public Const LfdNrPropertyName As String = "LfdNr"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const WebDatumPropertyName As String = "WebDatum"

    Private _GUID As String = ""
    Private _Kunde As String = ""
    Private _LfdNr As Integer = 0
    Private _RecordNr As Integer = 0
    Private _WebDatum As Integer = 0

    Public Property GUID As String
        Get
            Return Me._GUID
        End Get
        Set(value As String)
            ' The GUID is kept as plain text with no format check, so any string, including "", is
            ' accepted; only Nothing is replaced.
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, Me._GUID) Then Exit Property
            Me._GUID = newValue
            OnPropertyChanged(GUIDPropertyName)
        End Set
    End Property


    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
            ' Customer text of any length is stored; comparison is ordinal and case-sensitive.
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Kunde) Then Exit Property
            _Kunde = newValue
            OnPropertyChanged(KundePropertyName)
        End Set
    End Property

    Public Property LfdNr As Integer
        Get
            Return _LfdNr
        End Get
        Set(value As Integer)
            ' Integer values are compared directly, so writing the current number again raises no
            ' notification.
            If value = _LfdNr Then Exit Property
            _LfdNr = value
            OnPropertyChanged(LfdNrPropertyName)
        End Set
    End Property

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value = _RecordNr Then Exit Property
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Property WebDatum As Integer
        Get
            Return _WebDatum
        End Get
        Set(value As Integer)
            ' WebDatum is an Integer, so the setter checks only numeric equality and no date
            ' range.
            If value = _WebDatum Then Exit Property
            _WebDatum = value
            OnPropertyChanged(WebDatumPropertyName)
        End Set
    End Property

End Class
End Namespace
