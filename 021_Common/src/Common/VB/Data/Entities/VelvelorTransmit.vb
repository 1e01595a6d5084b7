' Bindable record with two string fields and three integer fields. Whenever a setter stores a
' different value, it raises a change notification through OnPropertyChanged. Each property has a
' constant holding its own name, and the setter passes that constant to the notification.
Imports Common.VB.Classes
Namespace Common.VB.Data.Entities
Public Class VelvelorTransmit
    Inherits PropertyChangedBase

#Region "Classlevel members"

#Region "Properties"
    Public Const GUIDPropertyName As String = "GUID"
	Private _GUID As String = ""
    Public Property GUID As String
        Get
            Return _GUID
        End Get
        Set(value As String)
			' Nothing is stored as an empty string, so the getter never returns Nothing, and
			' assigning Nothing to an already empty value raises no event.
			Dim sValue As String = If(value, "")
            ' Comparison is ordinal, so a change in letter case alone still counts as a change.
            If String.Equals(sValue, _GUID) = False Then
                _GUID = sValue
                OnPropertyChanged(GUIDPropertyName)
            End If
        End Set
    End Property
	Public Const KundePropertyName As String = "Kunde"
	Private _Kunde As String = ""
    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
			Dim sValue As String = If(value, "")
            If String.Equals(sValue, _Kunde) = False Then
                _Kunde = sValue
                OnPropertyChanged(KundePropertyName)
            End If
        End Set
    End Property
	Public Const LfdNrPropertyName As String = "LfdNr"
	Private _LfdNr As Integer = 0
    Public Property LfdNr As Integer
        Get
            Return _LfdNr
        End Get
        Set(value As Integer)
            ' The integer setters follow the same rule: an equal value is ignored and only a real
            ' change raises the event.
            If value <> _LfdNr Then
                _LfdNr = value
                OnPropertyChanged(LfdNrPropertyName)
            End If
        End Set
    End Property
	Public Const RecordNrPropertyName As String = "RecordNr"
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
	Public Const WebDatumPropertyName As String = "WebDatum"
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

#End Region 'Properties

#End Region 'Classlevel members

End Class 'VelvelorTransmit
End Namespace
