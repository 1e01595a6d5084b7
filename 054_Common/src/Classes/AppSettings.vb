' Holds the application-wide settings in one shared object that can only be reached through
' Instance, because the constructor is private; the first read of Instance creates the object and
' every later read returns that same object. Most setters store the value and then raise a change
' notification through the inherited OnPropertyChanged, so bound views follow the change.
' BenutzerEinstellungen, DataAccess and ProgrammEinstellungen raise no notification.
' TelerikThemeColor has no field of its own and is derived from TelerikTheme on each read.
Option Strict On

Namespace Classes
Public Class AppSettings
	Inherits Common.VB.Classes.PropertyChangedBase

#Region "Attributes"

	Private _BenutzerEinstellungen As Common.VB.Interfaces.ISettings
	Private _BenutzerNr As Integer
	Private _LfdNr As Integer
	Private _MitAufmass As Boolean?
	Private _DataAccess As Common.VB.Classes.DataAccess
	Private _HwndPosErf As IntPtr
	''' <summary>
	''' Backing field of Instance; it stays Nothing until Instance is first read.
	''' </summary>
	Private Shared _Instance As AppSettings
	Private _Konfig As Konfig
	Private _PrjNr As String = ""
	Private _ProgrammEinstellungen As Common.VB.Interfaces.ISettings
	''' <summary>
	''' This theme is used until a value is set. VelvelorPfad and XMLDateiPfad start as Nothing,
	''' unlike PrjNr, which starts empty.
	''' </summary>
	Private _TelerikTheme As String = "Vista"
	Private _VariantenNr As Integer
	Private _VelvelorPfad As String
	Private _XMLDateiPfad As String

#End Region

#Region "Constructor"

	''' <summary>
	''' Private, so no second settings object can be made outside this class; callers use Instance
	''' instead.
	''' </summary>
	Private Sub New()
	End Sub

#End Region

#Region "Properties"

	Public Property BenutzerEinstellungen As Common.VB.Interfaces.ISettings
		Get
			Return _BenutzerEinstellungen
		End Get
		Set(value As Common.VB.Interfaces.ISettings)
			_BenutzerEinstellungen = value
		End Set
	End Property

	Public Property BenutzerNr As Integer
		Get
			Return _BenutzerNr
		End Get
		Set(value As Integer)
			_BenutzerNr = value
			' Raised on every set, even when the value is unchanged, because no comparison is made
			' first.
			OnPropertyChanged("BenutzerNr")
		End Set
	End Property

	Public Property DataAccess As Common.VB.Classes.DataAccess
		Get
			Return _DataAccess
		End Get
		Set(value As Common.VB.Classes.DataAccess)
			_DataAccess = value
		End Set
	End Property

	Public Property HwndPosErf As IntPtr
		Get
			Return _HwndPosErf
		End Get
		Set(value As IntPtr)
			_HwndPosErf = value
			OnPropertyChanged("HwndPosErf")
		End Set
	End Property

	Public Shared ReadOnly Property Instance As AppSettings
		Get
			If IsNothing(_Instance) Then
				_Instance = New AppSettings
			End If

			Return _Instance
		End Get
	End Property

	Public Property Konfig As Konfig
		Get
			Return _Konfig
		End Get
		Set(value As Konfig)
			_Konfig = value
			OnPropertyChanged("Konfig")
		End Set
	End Property

	''' <summary>
	''' Eine laufende Nummer, die bei sehr vielen (Teil-)Operationen bspw. zur Namensvergabe benötigt wird
	''' </summary>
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
	''' Nullable, so Nothing (the start value) stays a third state, distinct from False.
	''' </summary>
	Public Property MitAufmass As Boolean?
		Get
			Return _MitAufmass
		End Get
		Set(value As Boolean?)
			_MitAufmass = value
			OnPropertyChanged("MitAufmass")
		End Set
	End Property

	Public Property PrjNr As String
		Get
			Return _PrjNr
		End Get
		Set(value As String)
			_PrjNr = value
			OnPropertyChanged("PrjNr")
		End Set
	End Property

	Public Property ProgrammEinstellungen As Common.VB.Interfaces.ISettings
		Get
			Return _ProgrammEinstellungen
		End Get
		Set(value As Common.VB.Interfaces.ISettings)
			_ProgrammEinstellungen = value
		End Set
	End Property

	Public Property TelerikTheme() As String
		Get
			Return _TelerikTheme
		End Get
		Set(value As String)
			_TelerikTheme = value
			OnPropertyChanged("TelerikTheme")
			' TelerikThemeColor is derived from the theme, so it is announced as well; without
			' this, a bound color would keep showing the old theme.
			OnPropertyChanged("TelerikThemeColor")
		End Set
	End Property

	Public ReadOnly Property TelerikThemeColor() As Windows.Media.Color
		Get
			' Resolved through the helper from the current theme on every read, so the result
			' always follows TelerikTheme.
			Return Common.VB.Classes.TelerikThemeHelper.GetThemeBackgroundColor(TelerikTheme)
		End Get
	End Property

	''' <summary>
	''' Eine Variantennummer, die es dem App ermöglicht, unterschiedliche Varianten/Individualisierungen bereit zu halten und damit auch verschiedene Programmpfade zu bestreiten
	''' </summary>
	Public Property VariantenNr As Integer
		Get
			Return _VariantenNr
		End Get
		Set(value As Integer)
			_VariantenNr = value
			OnPropertyChanged("VariantenNr")
		End Set
	End Property

	Public Property VelvelorPfad() As String
		Get
			Return _VelvelorPfad
		End Get
		Set(value As String)
			_VelvelorPfad = value
			OnPropertyChanged("VelvelorPfad")
		End Set
	End Property

	''' <summary>
	''' Liegt in der Regel D:\XML\{PrjNr|RepNr}\{PrjNr|RepNr}.xml
	''' </summary>
	Public Property XMLDateiPfad() As String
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
