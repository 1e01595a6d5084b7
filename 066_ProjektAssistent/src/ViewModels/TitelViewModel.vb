' Wraps a Titel as a list row and adds row state: selection, an insert-template flag and an order
' number. DisplayName is derived. A row flagged as insert template shows a fixed prompt, and any
' other row shows the model's Bezeichnung. The view model listens to the model's PropertyChanged
' and re-raises DisplayName when Bezeichnung changes, which keeps that derived text current. The
' IsInsertTemplate setter raises DisplayName for the same reason.
Imports MeldaRo.Entities
Imports Common.Classes
Imports Common.Enumerations
Imports ProjektAssistent.Classes

Namespace ViewModels

	''' <summary>
	''' ViewModel für Titel
	''' </summary>
	Public Class TitelViewModel

		Inherits PropertyChangedBase

#Region "Properties"

		Public Property Model As Titel
			Get
				Return _Model
			End Get
			Set(value As Titel)
				' The handler is detached from the outgoing model first, so a replaced Titel can
				' no longer raise DisplayName changes on this row. Both steps accept Nothing.
				If _Model IsNot Nothing Then RemoveHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
				_Model = value
				If _Model IsNot Nothing Then AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
				Me.OnPropertyChanged("")
			End Set
		End Property
		Public Const ModelPropertyName As String = "Model"
		Private _Model As Titel

		Public ReadOnly Property DisplayName As String
			Get
				' Example: with IsInsertTemplate True the text is "Titel einfügen..." even when
				' Bezeichnung is empty. With False and Bezeichnung "Dach decken" it is "Dach
				' decken".
				Return If(IsInsertTemplate, "Titel einfügen...", Me.Model.Bezeichnung)
			End Get
		End Property
		Public Const DisplayNamePropertyName As String = "DisplayName"

		Public Property IsSelected As Boolean
			Get
				Return _IsSelected
			End Get
			Set(value As Boolean)
				_IsSelected = value
				MyBase.OnPropertyChanged(IsSelectedPropertyName)
			End Set
		End Property
		Public Const IsSelectedPropertyName As String = "IsSelected"
		Private _IsSelected As Boolean

		''' <summary>
		''' Gibt an, ob diese TitelModel Instanz als Einfüge-Template genutzt werden soll
		''' </summary>
		Public Property IsInsertTemplate As Boolean
			Get
				Return _IsInsertTemplate
			End Get
			Set(value As Boolean)
				_IsInsertTemplate = value
				MyBase.OnPropertyChanged(IsInsertTemplatePropertyName)
				' DisplayName depends on this flag, so bindings to it must be told to re-read as
				' well.
				MyBase.OnPropertyChanged(DisplayNamePropertyName)
			End Set
		End Property
		Public Const IsInsertTemplatePropertyName As String = "IsInsertTemplate"
		Private _IsInsertTemplate As Boolean

		''' <summary>
		''' ReihenfolgeNr des Titels
		''' </summary>
		Public Property ReihenfolgeNr As Integer
			Get
				Return _ReihenfolgeNr
			End Get
			Set(value As Integer)
				_ReihenfolgeNr = value
				' Held only on the view model and not written to the Titel.
				MyBase.OnPropertyChanged(ReihenfolgeNrPropertyName)
			End Set
		End Property
		Public Const ReihenfolgeNrPropertyName As String = "ReihenfolgeNr"
		Private _ReihenfolgeNr As Integer

#End Region ' Properties

#Region "Event Handlers"

		Private Sub Evt_Model_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				' Bezeichnung is the only model property that feeds a derived value here. Every
				' other change is ignored.
				Case "Bezeichnung"
					MyBase.OnPropertyChanged(DisplayNamePropertyName)
			End Select
		End Sub

#End Region ' Event Handlers

#Region "Methods"

		''' <summary>
		''' C'tor
		''' </summary>
		Public Sub New(pModel As Titel)
			_Model = pModel
			' pModel must not be Nothing here, unlike in the Model setter, because the handler is
			' attached without a check.
			AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
		End Sub

#End Region ' Methods

	End Class
End Namespace
