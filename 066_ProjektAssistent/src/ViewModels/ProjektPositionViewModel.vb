' Wraps a ProjektPosition model for the views. Next to the model it keeps UI-only flags for
' deletion, drop target and selection, and adds values derived from the model. The model's
' PropertyChanged event is forwarded, so that changes to RecordNr and PosArt re-announce IsNew and
' MengeEingebbar. The subscription moves with the model whenever Model is replaced. Edit opens the
' title editor for subtitle positions and writes the result back into the model.
Imports MeldaRo.Entities
Imports Common.Classes
Imports Common.Interfaces
Imports GalaSoft.MvvmLight.Messaging
Imports ProjektAssistent.Classes

Namespace ViewModels
Public Class ProjektPositionViewModel
	Inherits PropertyChangedBase

#Region " Public-Properties "
	Public Const MengeEingebbarPropertyName As String = "MengeEingebbar"
	''' <summary>
	''' Quantity input is allowed only for Artikel and Baugruppe positions; every other position
	''' type gives False.
	''' </summary>
	Public ReadOnly Property MengeEingebbar As Boolean
		Get
			If Me.Model.PosArtEnum = ProjektPosition.EnumPositionArt.Artikel Then
				' Input Menge für Artikel
				Return True
			End If
			If Me.Model.PosArtEnum = ProjektPosition.EnumPositionArt.Baugruppe Then
				' Input Menge für Baugruppe
				Return True
			End If
			Return False
		End Get
	End Property

	Public Const IsDeletedPropertyName As String = "IsDeleted"
	Private _IsDeleted As Boolean
	Public Property IsDeleted() As Boolean
		Get
			Return _IsDeleted
		End Get
		Set(ByVal value As Boolean)
			If value = _IsDeleted Then
				Return
			End If

			_IsDeleted = value

			' Delete wird im ViewModel vorgehalten und erst mit Save eingetragen

			' Update bindings
			Me.OnPropertyChanged(IsDeletedPropertyName)

			' Marking a row as deleted also clears its selection, so a deleted row does not stay
			' in a selection; setting the flag back to False leaves IsSelected as it is.
			If _IsDeleted = True Then
				Me.IsSelected = False
			End If
		End Set
	End Property

	Public Const IsDropTargetPropertyName As String = "IsDropTarget"
	Private _IsDropTarget As Boolean
	Public Property IsDropTarget() As Boolean
		Get
			Return _IsDropTarget
		End Get
		Set(ByVal value As Boolean)
			If value = _IsDropTarget Then
				Return
			End If

			_IsDropTarget = value

			' Update bindings
			Me.OnPropertyChanged(IsDropTargetPropertyName)
		End Set
	End Property

	Public Const IsNewPropertyName As String = "IsNew"
	Public ReadOnly Property IsNew As Boolean
		Get
			' A RecordNr of 0 counts as new; the value is re-announced whenever the model reports
			' a RecordNr change.
			Return Me.Model.RecordNr = 0
		End Get
	End Property

	Public Const IsSelectedPropertyName As String = "IsSelected"
	Private _IsSelected As Boolean
	Public Property IsSelected() As Boolean
		Get
			Return _IsSelected
		End Get
		Set(value As Boolean)
			If value = _IsSelected Then Return

			_IsSelected = value
			Me.OnPropertyChanged(IsSelectedPropertyName)
		End Set
	End Property

	Public Const EditOnDropPropertyName As String = "EditOnDrop"
	Private _EditOnDrop As Boolean
	Public Property EditOnDrop() As Boolean
		Get
			Return _EditOnDrop
		End Get
		Set(ByVal value As Boolean)
			If value = _EditOnDrop Then
				Return
			End If

			_EditOnDrop = value

			' Update bindings
			Me.OnPropertyChanged(EditOnDropPropertyName)

			' Zur Verwendung nur im Rahmen der Neuanlage nach Drop aus Suche.
			' Sie haben als Vorgabewert False, sollen also von außen auf True gesetzt werden.
		End Set
	End Property

	Public Const ModelPropertyName As String = "Model"
	Private _Model As ProjektPosition
	Public Property Model As ProjektPosition
		Get
			Return _Model
		End Get
		Set(value As ProjektPosition)
			' The handler is taken off the old model before the swap, so a replaced model no
			' longer raises notifications here; Nothing is accepted and leaves no subscription.
			If _Model IsNot Nothing Then
				RemoveHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
			End If
			_Model = value
			If _Model IsNot Nothing Then
				AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
			End If
			Me.OnPropertyChanged("")
		End Set
	End Property

#End Region

#Region " Eventhandler "
	Private Sub Evt_Model_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
		' PropertyChanged-Eventhandler des Models

		' Update bindings
		Select Case e.PropertyName
			Case "RecordNr"
				Me.OnPropertyChanged(IsNewPropertyName)
			' The model reports "PosArt" while MengeEingebbar reads PosArtEnum, so this case is
			' what ties the two together.
			Case "PosArt"
				Me.OnPropertyChanged(MengeEingebbarPropertyName)
		End Select

	End Sub
#End Region

#Region " Konstruktion "
	''' <summary>
	''' pModel is subscribed to directly, without a Nothing check, so it must be an instance; no
	''' change notification is raised here.
	''' </summary>
	Public Sub New(ByVal pModel As ProjektPosition)
		Me._Model = pModel

		' Neues Model binden
		AddHandler Me._Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged


	End Sub
#End Region

#Region " Funktionen "
	Function Edit() As Boolean
		Edit = False

		Try
			' Only Untertitel positions are handled: the model is copied into a new Titel and
			' edited through TitelEditViewModel, and it is assigned back only when that edit
			' reports success, which makes the result True. Other position types, and exceptions
			' shown through DialogService, leave False.
			If Me.Model.PosArtEnum = ProjektPosition.EnumPositionArt.Untertitel Then
				' Untertitel
				Dim objTitel As New Titel
				objTitel.ProjektPositionZuweisen(Me.Model)
				Dim objTitelEditVM = New TitelEditViewModel(objTitel)

				If objTitelEditVM.Edit Then
					objTitel = objTitelEditVM.Model
					Me.Model.TitelZuweisen(objTitel)
					Edit = True
				End If
				Exit Try
			End If

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Function


#End Region

End Class
End Namespace
