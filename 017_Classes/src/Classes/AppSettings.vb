' Keeps application-wide state in one lazily created instance: the current action, project number,
' variant number, a file path and a DataAccess object. The setters for Aktion, LVDatei, PrjNr and
' VariantenNr return early on an unchanged value and otherwise raise PropertyChanged, so bound
' views refresh only on real changes. DataAccess is stored without any notification.
Imports System.ComponentModel
Imports Common.Classes

Namespace Classes
Public Class AppSettings
	Implements INotifyPropertyChanged

	Public Enum EnumAktion
		Unbekannt = 0
		Import = 1
		Export = 2
	End Enum

	Public Const DBNAME_TEMPDB As String = "ProjekTempDB"

#Region "CTR"

	Private Shared _Instance As AppSettings

	Public Shared ReadOnly Property Instance As AppSettings
		Get
			If IsNothing(_Instance) Then
				' The first read of Instance creates the object; every later read returns that
				' same object.
				_Instance = New AppSettings()
			End If
			Return _Instance
		End Get
	End Property

	''' <summary>
	''' The constructor is private, so Instance is the only way to get an AppSettings.
	''' </summary>
	Private Sub New()
	End Sub

#End Region

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	Private Sub OnPropertyChanged(propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub

	Private _Aktion As EnumAktion
	Private _PrjNr As String
	Private _VariantenNr As Integer
	Private _DataAccess As DataAccess
	Private _LVDatei As String

	Public Property Aktion() As EnumAktion
		Get
			Return _Aktion
		End Get
		Set(value As EnumAktion)
			' Comparing with the current value suppresses the event when the same action is
			' assigned again.
			If value = Me.Aktion Then Return
			_Aktion = value
			OnPropertyChanged(NameOf(Aktion))
		End Set
	End Property

	Public Property DataAccess As DataAccess
		Get
			Return _DataAccess
		End Get
		Set(ByVal value As DataAccess)
			' No PropertyChanged is raised here, so bindings on DataAccess do not see a replaced
			' object.
			_DataAccess = value
		End Set
	End Property

	Public Property LVDatei As String
		Get
			Return _LVDatei
		End Get
		Set(ByVal value As String)
			' The shared String.Equals accepts Nothing on either side; Nothing and "" count as
			' different, so switching between them still notifies.
			If String.Equals(value, Me.LVDatei) Then Return
			_LVDatei = value
			OnPropertyChanged(NameOf(LVDatei))
		End Set
	End Property

	Public Property PrjNr As String
		Get
			Return _PrjNr
		End Get
		Set(ByVal value As String)
			If String.Equals(value, Me.PrjNr) Then Return
			_PrjNr = value
			OnPropertyChanged(NameOf(PrjNr))
		End Set
	End Property

	Public Property VariantenNr As Integer
		Get
			Return _VariantenNr
		End Get
		Set(ByVal value As Integer)
			If value = Me.VariantenNr Then Return
			_VariantenNr = value
			OnPropertyChanged(NameOf(VariantenNr))
		End Set
	End Property
End Class
End Namespace
