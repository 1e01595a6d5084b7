' Represents one transmitted record as an object that reports its own changes. Each setter stores
' a value and calls OnPropertyChanged with its name constant only when the value differs from the
' current one. Unlike the synchronisation entity, the string properties here turn Nothing into an
' empty string but apply no length limit.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities

Public Class VelvelorTransmit
    Inherits PropertyChangedBase

    Public Sub New()

    End Sub
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const KundePropertyName As String = "Kunde"
    Public Const GUIDPropertyName As String = "GUID"
    Public Const WebDatumPropertyName As String = "WebDatum"
    Public Const LfdNrPropertyName As String = "LfdNr"

    Private _RecordNr As Integer
    Public Property RecordNr As Integer
        Get
            Return Me._RecordNr
        End Get
        Set
            If (value = Me._RecordNr) Then
                Return
            End If

            Me._RecordNr = value
            Me.OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property


    Private _Kunde As String = ""
    Public Property Kunde As String
        Get
            Return Me._Kunde
        End Get
        Set
            ' Because Nothing is turned into an empty string first, the property never holds
            ' Nothing. Assigning Nothing to an already empty Kunde raises no notification.
            Dim s As String = If(value, "")
            If (String.Equals(s, Me._Kunde)) Then
                Return
            End If

            Me._Kunde = s
            Me.OnPropertyChanged(KundePropertyName)

        End Set
    End Property

    Private _GUID As String = ""
    Public Property GUID As String
        Get
            Return Me._GUID
        End Get
        Set
            Dim s As String = If(value, "")

            If (String.Equals(s, Me._GUID)) Then
                Return
            End If

            Me._GUID = s
            Me.OnPropertyChanged(GUIDPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' WebDatum is a plain Integer with default 0. The setter checks neither range nor format, so
    ''' it stores any Integer as given.
    ''' </summary>
    Private _WebDatum As Integer = 0
    Public Property WebDatum As Integer
        Get
            Return Me._WebDatum
        End Get
        Set
            If (value = Me._WebDatum) Then
                Return
            End If

            Me._WebDatum = value
            Me.OnPropertyChanged(WebDatumPropertyName)
        End Set
    End Property

    Private _LfdNr As Integer = 0
    Public Property LfdNr As Integer
        Get
            Return Me._LfdNr
        End Get
        Set
            If (value = Me._LfdNr) Then
                Return
            End If

            Me._LfdNr = value
            Me.OnPropertyChanged(LfdNrPropertyName)
        End Set
    End Property


End Class
End Namespace
