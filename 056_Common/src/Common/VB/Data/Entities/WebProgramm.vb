Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' liste der verschiedenen Software-Versionen
''' </summary>
Public Class WebProgramm
    Inherits PropertyChangedBase


#Region "Column-Length constants"
    ''' <summary>
    ''' Maximale Lange der ProgrammName Feldinhalte
    ''' </summary>
    Public Const ProgrammNameMaxLen As Integer = 100
    ''' <summary>
    ''' Maximale Lange der Version Feldinhalte
    ''' </summary>
    Public Const VersionMaxLen As Integer = 10
#End Region

#Region "Property names"
    ''' <summary>
    ''' Namen der Spalten
    ''' </summary>
    Public Const GeändertAmPropertyName As String = "GeändertAm"
    ''' <summary>
    ''' Each name goes to OnPropertyChanged and must stay equal to its property's name.
    ''' </summary>
    Public Const ID_ProgrammPropertyName As String = "ID_Programm"
    Public Const KundeGUIDPropertyName As String = "KundeGUID"
    Public Const ModulNrPropertyName As String = "ModulNr"
    Public Const ProgrammNamePropertyName As String = "ProgrammName"
    Public Const VersionPropertyName As String = "Version"

    ''' <summary>
    ''' Same 36-character limit as WebKunde.KundeGUID, so GUIDs from both records match after
    ''' cutting.
    ''' </summary>
    Public Const KundeGUIDMaxLen As Integer = 36
#End Region

#Region "Private properties"
    ''' <summary>
    ''' datum der letzten Datei ...aenderung bis datum =udnb 00:00:00 um zu sehen, dass die DAten gelesen wurden.
    ''' </summary>
    Private _GeändertAm As DateTime? = Nothing

    ''' <summary>
    ''' eindeutiger key
    ''' </summary>
    Private _ID_Programm As Integer = 0

    ''' <summary>
    ''' Kunden GUID
    ''' </summary>
    Private _KundeGUID As String = ""

    ''' <summary>
    ''' Nummer des Moduls.
    ''' </summary>
    Private _ModulNr As Integer = 0

    ''' <summary>
    ''' Name der eigentlichen Programmdateii
    ''' </summary>
    Private _ProgrammName As String = ""

    ''' <summary>
    ''' verwendete Version des Programms
    ''' </summary>
    Private _Version As String = ""

#End Region


#Region "Public Eigenschaften"
    '''<summary>
    '''datum der letzten Datei ...aenderung bis datum =udnb 00:00:00 um zu sehen, dass die DAten gelesen wurden.
    '''</summary>
    Public Property GeändertAm() As DateTime?
        Get
            Return Me._GeändertAm
        End Get
        Set
            ' If either date is Nothing, the comparison yields Nothing and GetValueOrDefault gives
            ' False. So the setter assigns and notifies even when both are Nothing.
            If Not (Value = Me._GeändertAm).GetValueOrDefault() Then
                Me._GeändertAm = Value
                OnPropertyChanged(GeändertAmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''eindeutiger key
    '''</summary>
    Public Property ID_Programm() As Integer
        Get
            Return Me._ID_Programm
        End Get
        Set
            If Value <> Me._ID_Programm Then
                Me._ID_Programm = Value
                OnPropertyChanged(ID_ProgrammPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Kunden GUID
    '''</summary>
    Public Property KundeGUID() As String
        Get
            Return Me._KundeGUID
        End Get
        Set
            Value = Left(If(Value, ""), KundeGUIDMaxLen)
            If Not String.Equals(Me._KundeGUID, Value) Then
                Me._KundeGUID = Value
                OnPropertyChanged(KundeGUIDPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Nummer des Moduls.
    '''</summary>
    Public Property ModulNr() As Integer
        Get
            Return Me._ModulNr
        End Get
        Set
            If Value <> Me._ModulNr Then
                Me._ModulNr = Value
                OnPropertyChanged(ModulNrPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Name der eigentlichen Programmdateii
    '''</summary>
    Public Property ProgrammName() As String
        Get
            Return Me._ProgrammName
        End Get
        Set
            ' Nothing becomes an empty string, and names longer than 100 characters are cut.
            Value = Left(If(Value, ""), ProgrammNameMaxLen)
            If Not String.Equals(Me._ProgrammName, Value) Then
                Me._ProgrammName = Value
                OnPropertyChanged(ProgrammNamePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''verwendete Version des Programms
    '''</summary>
    Public Property Version() As String
        Get
            Return Me._Version
        End Get
        Set
            Value = Left(If(Value, ""), VersionMaxLen)
            If Not String.Equals(Me._Version, Value) Then
                Me._Version = Value
                OnPropertyChanged(VersionPropertyName)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
