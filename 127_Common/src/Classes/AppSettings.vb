' Holds the values read once from the command line in a single object reachable through Instance.
' Startup code fills it, and DataService later reads the order number and supplier number from it
' without their being passed around. Every setter stores the value and then raises a change
' notification through PropertyChangedBase.
Option Explicit On 
Option Strict On

Imports Common.VB.Classes

Namespace Classes
''' <summary>
''' Klasse zur Implementation der App-Settings über INotifyPropertyChanged
''' </summary>
''' <remarks>Als Singleton implementiert, da globale Werte</remarks>
Public Class AppSettings
    Inherits PropertyChangedBase

    'Explizter PropertyName um Code-Inspection keine Probleme zu machen
    Public Const BestellNrPropertyName As String = "BestellNr"
    ''' <summary>
    ''' Each constant is the name sent with its property's change notification. It must stay equal
    ''' to the property name for bindings to pick the change up.
    ''' </summary>
    Public Const DataAccessPropertyName As String = "DataAccess"
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    Public Const LieferantNrPropertyName As String = "LieferantNr"
    Public Const LANNOVELBenutzerkennungPropertyName As String = "LANNOVELBenutzerkennung"
    Public Const LANNOVELKundenNrPropertyName As String = "LANNOVELKundenNr"
    Public Const LANNOVELPasswortPropertyName As String = "LANNOVELPasswort"

    Private _BestellNr As String
    Private _DataAccess As DataAccess
    Private _FirmenNr As Integer
    Private Shared _Instance As AppSettings
    Private _LieferantNr As String
    Private _LANNOVELBenutzerkennung As String
    Private _LANNOVELKundenNr As String
    Private _LANNOVELPasswort As String

    ''' <summary>
    ''' The setters do not compare with the old value, so assigning the same order number again
    ''' still raises a notification.
    ''' </summary>
    Public Property BestellNr As String
        Get
            BestellNr = _BestellNr
        End Get
        Set(value As String)
            _BestellNr = value
            OnPropertyChanged(BestellNrPropertyName)
        End Set
    End Property

    Public Property DataAccess As DataAccess
        Get
            DataAccess = _DataAccess
        End Get
        Set(value As DataAccess)
            _DataAccess = value
            OnPropertyChanged(DataAccessPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This company number is separate from DataAccess.FirmenNr, which is the one startup fills.
    ''' </summary>
    Public Property FirmenNr As Integer
        Get
            FirmenNr = _FirmenNr
        End Get
        Set(value As Integer)
            _FirmenNr = value
            OnPropertyChanged(FirmenNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Singleton-Instanz bereitstellen
    ''' </summary>
    ''' <remarks>Singleton-Instanz bei Bedarf anlegen</remarks>
    Public Shared ReadOnly Property Instance As AppSettings
        Get
            ' Created on first access; every later access returns the same object, so values set
            ' during startup are seen everywhere.
            If IsNothing(_Instance) Then
                _Instance = New AppSettings
            End If
            Return _Instance
        End Get
    End Property

    Public Property LieferantNr As String
        Get
            LieferantNr = _LieferantNr
        End Get
        Set(value As String)
            _LieferantNr = value
            OnPropertyChanged(LieferantNrPropertyName)
        End Set
    End Property

    Public Property LANNOVELBenutzerkennung As String
        Get
            LANNOVELBenutzerkennung = _LANNOVELBenutzerkennung
        End Get
        Set(value As String)
            _LANNOVELBenutzerkennung = value
            OnPropertyChanged(LANNOVELBenutzerkennungPropertyName)
        End Set
    End Property

    Public Property LANNOVELKundenNr As String
        Get
            LANNOVELKundenNr = _LANNOVELKundenNr
        End Get
        Set(value As String)
            _LANNOVELKundenNr = value
            OnPropertyChanged(LANNOVELKundenNrPropertyName)
        End Set
    End Property

    Public Property LANNOVELPasswort As String
        Get
            LANNOVELPasswort = _LANNOVELPasswort
        End Get
        Set(value As String)
            _LANNOVELPasswort = value
            OnPropertyChanged(LANNOVELPasswortPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Private, so that Instance is the only way to obtain an AppSettings.
    ''' </summary>
    Private Sub New()
        'Privater Konstrukor für Singleton-Klasse
    End Sub

End Class
End Namespace
