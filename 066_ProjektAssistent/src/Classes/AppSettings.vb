' Keeps the values of one program run in a single shared object. Startup fills it from the command
' line, and the rest of the program reads the theme, project keys, configuration and database
' connection from it. Instance creates the object on first access, and the private constructor
' keeps outside code from making another. Every setter stores its value and raises PropertyChanged
' with the property's name, so bound views see later changes; the TelerikTheme setter also
' announces the color derived from it.
Imports System.Windows

Imports Common.Classes


Imports MeldaRo


Imports ProjektAssistent.ViewModels

Namespace Classes

    Public Class AppSettings
        Inherits PropertyChangedBase

        Private Shared _Instance As AppSettings
        Public Shared ReadOnly Property Instance As AppSettings
            Get
                ' The object is created on the first read of Instance, and every later read
                ' returns that same object.
                If IsNothing(_Instance) Then _Instance = New AppSettings ' assign only on 1.st call
                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' The constructor is private, so Instance is the only way to get an AppSettings.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Properties"

        Private _BenutzerNr As Integer
        Public Property BenutzerNr As Integer
            Get
                Return _BenutzerNr
            End Get
            Set(value As Integer)
                _BenutzerNr = value
                OnPropertyChanged("BenutzerNr")
            End Set
        End Property

        Private _HwndPosErf As System.IntPtr
        Public Property HwndPosErf As System.IntPtr
            Get
                Return _HwndPosErf
            End Get
            Set(value As System.IntPtr)
                _HwndPosErf = value
                OnPropertyChanged("HwndPosErf")
            End Set
        End Property

        Private _Konfig As Konfig
        Public Property Konfig As Konfig
            Get
                Return _Konfig
            End Get
            Set(value As Konfig)
                _Konfig = value
                OnPropertyChanged("Konfig")
            End Set
        End Property

        Private _LfdNr As Integer
        Public Property LfdNr As Integer
            Get
                Return _LfdNr
            End Get
            Set(value As Integer)
                _LfdNr = value
                OnPropertyChanged("LfdNr")
            End Set
        End Property

        ''' <summary>
        ''' MitAufmass is nullable so that Nothing can mean that no valid 0/1 value was given; the
        ''' startup check relies on this.
        ''' </summary>
        Private _MitAufmass As Nullable(Of Boolean)
        Public Property MitAufmass As Nullable(Of Boolean)
            Get
                Return _MitAufmass
            End Get
            Set(value As Nullable(Of Boolean))
                _MitAufmass = value
                OnPropertyChanged("MitAufmass")
            End Set
        End Property

        Private _PrjNr As String = ""
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                _PrjNr = value
                OnPropertyChanged("PrjNr")
            End Set
        End Property

        ''' <summary>
        ''' The default "Vista" applies only until startup assigns a theme from the command line.
        ''' </summary>
        Private _TelerikTheme As String = "Vista"
        Public Property TelerikTheme As String
            Get
                Return _TelerikTheme
            End Get
            Set(value As String)
                _TelerikTheme = value
                OnPropertyChanged("TelerikTheme")
                ' TelerikThemeColor has no field of its own, so its change notice is raised here
                ' whenever the theme changes.
                OnPropertyChanged("TelerikThemeColor")
            End Set
        End Property
        Public ReadOnly Property TelerikThemeColor As Windows.Media.Color
            Get
                ' The color is computed on every read from the current TelerikTheme string.
                Return TelerikThemeHelper.GetThemeBackgroundColor(TelerikTheme)
            End Get
        End Property

        Private _UserSettings As Common.Interfaces.ISettings
        Public Property UserSettings As Common.Interfaces.ISettings
            Get
                Return _UserSettings
            End Get
            Set(value As Common.Interfaces.ISettings)
                _UserSettings = value
                OnPropertyChanged("UserSettings")
            End Set
        End Property

        Private _VariantenNr As Integer
        Public Property VariantenNr As Integer
            Get
                Return _VariantenNr
            End Get
            Set(value As Integer)
                _VariantenNr = value
                OnPropertyChanged("VariantenNr")
            End Set
        End Property

        Private _ViewModelLocator As ViewModelLocator
        Public Property ViewModelLocator As ViewModelLocator
            Get
                Return _ViewModelLocator
            End Get
            Set(value As ViewModelLocator)
                _ViewModelLocator = value
                OnPropertyChanged("ViewModelLocator")
            End Set
        End Property

        ''' <summary>
        ''' One connection object serves all repositories; whoever replaces it here must dispose the
        ''' previous one, since only the value in this property is disposed at shutdown.
        ''' </summary>
        Private _WDDBConnection As WDDBConnection
        Public Property WDDBConnection As WDDBConnection
            Get
                Return _WDDBConnection
            End Get
            Set(value As WDDBConnection)
                _WDDBConnection = value
                OnPropertyChanged("WDDBConnection")
            End Set
        End Property

        Private _VelvelorPfad As String
        Public Property VelvelorPfad As String
            Get
                Return _VelvelorPfad
            End Get
            Set(value As String)
                _VelvelorPfad = value
                OnPropertyChanged("VelvelorPfad")
            End Set
        End Property

        Private _PosErfFensterTitel As String
        Public Property PosErfFensterTitel As String
            Get
                Return _PosErfFensterTitel
            End Get
            Set(value As String)
                _PosErfFensterTitel = value
                OnPropertyChanged("PosErfFensterTitel")
            End Set
        End Property

        Private _XMLDateiPfad As String
        Public Property XMLDateiPfad As String
            Get
                Return _XMLDateiPfad
            End Get
            Set(value As String)
                _XMLDateiPfad = value
                OnPropertyChanged("XMLDateiPfad")
            End Set
        End Property
#End Region

    End Class
End Namespace
