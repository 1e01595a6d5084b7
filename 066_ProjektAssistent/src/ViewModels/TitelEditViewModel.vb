' Backs a modal dialog for editing one Titel. Edit opens the dialog through DialogService, passing
' this instance and a fixed title, and returns the Boolean the service reports. The Cancel and
' Confirm commands do nothing but set DialogResult, which raises its own change notification.
' SaveCommand works differently: it sends a SaveMessage carrying this instance through the MVVM
' Light Messenger, addressed by the ViewModelId token, so the saving is left to whichever receiver
' is registered for that token.
Imports Common.Classes
Imports GalaSoft.MvvmLight.Messaging
Imports GalaSoft.MvvmLight.Command
Imports ProjektAssistent.Classes
Imports Common.Interfaces
Imports Common.Enumerations
Imports ProjektAssistent.Messages
Imports MeldaRo.Entities

Namespace ViewModels

	Public Class TitelEditViewModel

		Inherits PropertyChangedBase

#Region "Properties"

		Public Overloads Property [Model] As Titel
			Get
				Return _Model
			End Get
			Set(value As Titel)
				_Model = value
				MyBase.OnPropertyChanged("")
			End Set
		End Property
		Public Const ModelPropertyName As String = "Model"
		Private _Model As Titel

		Public ReadOnly Property CancelCommand As RelayCommand
			Get
				Return _CancelCommand
			End Get
		End Property
		''' <summary>
		''' The commands are built in field initializers, so they exist before the constructor body
		''' runs and are never replaced afterwards.
		''' </summary>
		Private _CancelCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Cancel)

		Public ReadOnly Property ConfirmCommand As RelayCommand
			Get
				Return _ConfirmCommand
			End Get
		End Property
		Private _ConfirmCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Confirm)

		''' <summary>
		''' Nullable, and Nothing until one of the commands sets True or False.
		''' </summary>
		Public Property DialogResult As Boolean?
			Get
				Return _DialogResult
			End Get
			Set(value As Boolean?)
				_DialogResult = value
				MyBase.OnPropertyChanged(DialogResultPropertyName)
			End Set
		End Property
		Public Const DialogResultPropertyName As String = "DialogResult"
		Private _DialogResult As Boolean?

		''' <summary>
		''' EventAggregator
		''' </summary>
		Public ReadOnly Property SaveCommand As RelayCommand
			Get
				Return _SaveCommand
			End Get
		End Property
		Private _SaveCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Save)

		''' <summary>
		''' Eindeutige Id für ViewModel Instanz
		''' </summary>
		Public Shared ReadOnly ViewModelId As String = Guid.NewGuid.ToString.ToUpper

#End Region ' Properties

#Region "Commands"

		''' <summary>
		''' Sets DialogResult to False to close dialog window.
		''' </summary>
		Public Sub Cmd_Cancel()
			DialogResult = False
		End Sub

		''' <summary>
		''' Sets DialogResult to True to close dialog window
		''' </summary>
		Public Sub Cmd_Confirm()
			DialogResult = True
		End Sub

		''' <summary>
		''' Sendet Save Meldung
		''' </summary>
		Public Sub Cmd_Save()
			Try
				Dim sm As New SaveMessage(Me)
				' ViewModelId is Shared, so every TitelEditViewModel sends with the same token.
				' Only recipients registered with that token receive the message.
				Messenger.Default.Send(sm, ViewModelId)       ' Id des Ziel Editors übergeben
			Catch ex As Exception
				' A failure while building or sending the message is reported to the user and not
				' rethrown.
				DialogService.Instance.ShowErr(ex)
			End Try
		End Sub

#End Region ' Commands

#Region "Event Handlers"

		Private Sub Evt_Model_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case Else
			End Select
		End Sub

#End Region ' Event Handlers

#Region "Methods"

		Public Sub New(pModel As Titel)
			_Model = pModel
			' pModel must not be Nothing, because the handler is attached to it directly.
			AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
		End Sub

		''' <summary>
		''' Geänderte Daten übernehmen
		''' </summary>
		''' <returns>True=Datensatz wurde modifiziert, andernfalls False</returns>
		Public Function [Edit]() As Boolean

			Dim result As Boolean = False
			Try

				' The result is whatever ShowDlg returns for this instance. The commands only set
				' DialogResult; they do not return anything to Edit themselves.
				result = DialogService.Instance.ShowDlg(Me, "ProjektAssistent - Titel bearbeiten")

			Catch ex As Exception
				' On any exception the error is shown and Edit returns the initial False.
				DialogService.Instance.ShowErr(ex)
			End Try
			Return result

		End Function

#End Region ' Methods

	End Class
End Namespace
