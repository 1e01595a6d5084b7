' Holds one record's values, two strings and three integers, as properties that store a new value
' and call OnPropertyChanged only when it differs from the stored one. String setters first turn
' Nothing into an empty string, so both getters never return Nothing. Assigning the current value
' again changes nothing and raises no notification.
Imports Common.Classes

Namespace Common.Data.Entities
    '''<summary>
    '''Datensaetze die in die Velvelor Transmitter Daten Uebertragung uebertragen werden sollen
    ''' </summary>
    Public Class VelvelorTransmit
        Inherits PropertyChangedBase

#Region "Field Name Constants"

        ''' <summary>
        ''' Each constant's value equals its property's name, so a listener can match either the
        ''' constant or the property name.
        ''' </summary>
        Public Const GUIDPropertyName As String = "GUID"
        Public Const KundePropertyName As String = "Kunde"
        Public Const LfdNrPropertyName As String = "LfdNr"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const WebDatumPropertyName As String = "WebDatum"

#End Region

#Region "Private Fields"

        ''' <summary>
        ''' Strings start empty rather than Nothing, which is the same value the setters store when
        ''' they are given Nothing.
        ''' </summary>
        Private _GUID As String = ""
        Private _Kunde As String = ""
        Private _LfdNr As Integer = 0
        Private _RecordNr As Integer = 0
        Private _WebDatum As Integer = 0

#End Region

#Region "Public Properties"

        Public Property GUID As String
            Get
                Return _GUID
            End Get
            Set(value As String)
                ' Example: with _GUID still empty, assigning Nothing yields "", and the equality
                ' check below returns without notifying.
                Dim newVal = If(value, "")
                ' The shared String.Equals compares ordinally and is case-sensitive, so changing
                ' only the letter case, such as "ab" to "AB", counts as a change and notifies.
                If String.Equals(newVal, _GUID) Then Return
                _GUID = newVal
                OnPropertyChanged(GUIDPropertyName)
            End Set
        End Property

        Public Property Kunde As String
            Get
                Return _Kunde
            End Get
            Set(value As String)
                Dim newVal = If(value, "")
                If String.Equals(newVal, _Kunde) Then Return
                _Kunde = newVal
                OnPropertyChanged(KundePropertyName)
            End Set
        End Property

        Public Property LfdNr As Integer
            Get
                Return _LfdNr
            End Get
            Set(value As Integer)
                ' Integer setters skip the null step; since fields start at 0, assigning 0 to a
                ' new instance raises nothing.
                If value = _LfdNr Then Return
                _LfdNr = value
                OnPropertyChanged(LfdNrPropertyName)
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                If value = _RecordNr Then Return
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        Public Property WebDatum As Integer
            Get
                Return _WebDatum
            End Get
            Set(value As Integer)
                If value = _WebDatum Then Return
                _WebDatum = value
                OnPropertyChanged(WebDatumPropertyName)
            End Set
        End Property

#End Region

    End Class
End Namespace
