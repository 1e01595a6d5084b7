' Holds process-wide importer settings in one lazily created shared instance, reached only through
' Instance because the constructor is private. Each settable property except DataAccess stores a
' value only when it differs from the current one, then raises PropertyChanged with its own name,
' so bound views refresh only on real changes. The server path drives two derived read-only paths,
' so its setter also announces those two names. DataAccess must be assigned before ProjekDBName is
' read, because that property reads its DBType.
Imports System.IO
Imports System.ComponentModel
Imports Common.Classes

Namespace Classes
Public Class AppSettings : Implements INotifyPropertyChanged
    Public Const MINIMUM_VELVELOR_VERSION As String = "14.4.1"
    Public Const WINCADIMPORTER_INI_SECTION As String = "WinCADImporter"
    Public Const LOGFILE As String = "WinCADImporterLog.txt"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Chooses the database name from the configured engine: a JET connection gives ProjekTempDB,
    ''' and any other DBType gives Projek. Reading it while DataAccess is still Nothing throws.
    ''' </summary>
    Public ReadOnly Property ProjekDBName As String
        Get
            Return If(Me.DataAccess.DBType = DataAccess.EnumDBType.JET, "ProjekTempDB", "Projek")
        End Get
    End Property

    Private Shared _Instance As AppSettings
    ''' <summary>
    ''' Creates the single instance on first access and returns that same object afterwards, so
    ''' every caller shares one set of values.
    ''' </summary>
    Public Shared ReadOnly Property Instance As AppSettings
        Get
            If IsNothing(_Instance) Then
                _Instance = New AppSettings()
            End If
            Return _Instance
        End Get
    End Property

    Private _Logging As Boolean
    Public Property Logging As Boolean
        Get
            Return Me._Logging
        End Get
        Set(value As Boolean)
            ' An equal value returns early, so assigning the current value raises no
            ' PropertyChanged.
            If value = Me.Logging Then Return
            Me._Logging = value
            OnPropertyChanged("Logging")
        End Set
    End Property

    Private _VelveLorUser As String
    Public Property VelveLorUser As String
        Get
            Return Me._VelveLorUser
        End Get
        Set(value As String)
            ' String.Equals treats two Nothing values as equal but Nothing and an empty string as
            ' different, so switching between those two still raises the event.
            If String.Equals(value, Me.VelveLorUser) Then Return
            Me._VelveLorUser = value
            Me.OnPropertyChanged("VelveLorUser")
        End Set
    End Property

    ''' <summary>
    ''' Empty while VelveLorPfadServer is empty, otherwise e.g. C:\WD gives C:\WD\calsavex.ini.
    ''' </summary>
    Public ReadOnly Property CalsaVexIniDateiPfad() As String
        Get
            Dim strFilePath As String = ""
            If Not String.IsNullOrEmpty(Me.VelveLorPfadServer) Then
                strFilePath = Path.Combine(Me.VelveLorPfadServer, "calsavex.ini")
            End If
            Return strFilePath
        End Get
    End Property

#Region "Eigenschaftswerte aus der Tabelle Projek.Ausgabe"

    Private _DataAccess As DataAccess
    Public Property DataAccess As DataAccess
        Get
            Return Me._DataAccess
        End Get
        Set(value As DataAccess)
            ' Unlike the other setters, this one neither compares the value nor raises
            ' PropertyChanged.
            Me._DataAccess = value
        End Set
    End Property

    Private _MitAufmass As Boolean?
    Public Property MitAufmass As Boolean?
        Get
            Return Me._MitAufmass
        End Get
        Set(value As Boolean?)
            If value = Me.MitAufmass Then Return
            Me._MitAufmass = value
            OnPropertyChanged("MitAufmass")
        End Set
    End Property

    Private _Nachkommastellen As Integer
    Public Property Nachkommastellen As Integer
        Get
            Return Me._Nachkommastellen
        End Get
        Set(value As Integer)
            If value = Me.Nachkommastellen Then Return
            Me._Nachkommastellen = value
            OnPropertyChanged("Nachkommastellen")
        End Set
    End Property

    Private _PrjNr As String
    Public Property PrjNr As String
        Get
            Return Me._PrjNr
        End Get
        Set(value As String)
            If String.Equals(value, Me.PrjNr) Then Return
            Me._PrjNr = value
            Me.OnPropertyChanged("PrjNr")
        End Set
    End Property

    Private _VariantenNr As Integer
    Public Property VariantenNr As Integer
        Get
            Return Me._VariantenNr
        End Get
        Set(value As Integer)
            If value = Me.VariantenNr Then Return
            Me._VariantenNr = value
            OnPropertyChanged("VariantenNr")
        End Set
    End Property

    Private _VelveLorPfadServer As String
    Public Property VelveLorPfadServer As String
        Get
            Return Me._VelveLorPfadServer
        End Get
        Set(value As String)
            If String.Equals(value, Me.VelveLorPfadServer) Then Return
            Me._VelveLorPfadServer = value
            Me.OnPropertyChanged("VelveLorPfadServer")
            ' CalsaVexIniDateiPfad and VelveLorDatenPfad are both computed from this path, so
            ' listeners are told they changed too. Any further property derived from this path
            ' would need its own notification here.
            Me.OnPropertyChanged("CalsaVexIniDateiPfad")
            Me.OnPropertyChanged("VelveLorDatenPfad")
        End Set
    End Property

    ''' <summary>
    ''' Empty while VelveLorPfadServer is empty, otherwise e.g. C:\WD gives C:\WD\Daten.
    ''' </summary>
    Public ReadOnly Property VelveLorDatenPfad() As String
        Get
            Dim strPath As String = ""
            If Not String.IsNullOrEmpty(Me.VelveLorPfadServer) Then
                strPath = Path.Combine(Me.VelveLorPfadServer, "Daten")
            End If
            Return strPath
        End Get
    End Property

#End Region

#Region "Protected & Private Methods"

    ''' <summary>
    ''' Private, so the only way to get an instance is the shared Instance property.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Every notifying setter calls this. Handlers receive this instance as the sender along with
    ''' the name of the affected property.
    ''' </summary>
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class
End Namespace
