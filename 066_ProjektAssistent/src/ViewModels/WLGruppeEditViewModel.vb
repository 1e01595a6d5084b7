' Backs a modal dialog for creating or editing a WLGruppe. Edit picks the dialog title from
' Model.Zaehler, where 0 means create, and returns what DialogService.ShowDlg reports. Bezeichnung
' and Gruppe read and write the model directly, trimming input and turning Nothing into an empty
' string. Cmd_Confirm sets DialogResult to True only after validation passes. Gruppe must not be
' empty, and for a new group no other WLGruppe from the model's lookup may carry the same name,
' ignoring case. Cmd_Cancel sets False without any checks.
Imports Common.Classes
Imports Common.Enumerations
Imports GalaSoft.MvvmLight.Command
Imports Common.Interfaces
Imports ProjektAssistent.Classes
Imports MeldaRo.Entities

Namespace ViewModels

	Public Class WLGruppeEditViewModel

		Inherits PropertyChangedBase

#Region "Properties"

		Public Overloads Property [Model] As WLGruppe
			Get
				Return _Model
			End Get
			Set(value As WLGruppe)
				_Model = value
				MyBase.OnPropertyChanged("")
			End Set
		End Property
		Public Const ModelPropertyName As String = "Model"
		Private _Model As WLGruppe

		Public ReadOnly Property CancelCommand As RelayCommand
			Get
				Return _CancelCommand
			End Get
		End Property
		Private _CancelCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Cancel)

		Public ReadOnly Property ConfirmCommand As RelayCommand
			Get
				Return _ConfirmCommand
			End Get
		End Property
		Private _ConfirmCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Confirm)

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

		Public Property Bezeichnung As String
			Get
				' The getter reads the model directly, so Model must be set before any binding
				' reads this property.
				Return [Model].Bezeichnung
			End Get
			Set(ByVal value As String)
				' Example: "  Dach " is stored as "Dach", and Nothing is stored as "".
				[Model].Bezeichnung = If(value, "").Trim()
				MyBase.OnPropertyChanged(BezeichnungPropertyName)
			End Set
		End Property
		Public Const BezeichnungPropertyName As String = "Bezeichnung"


		Public Property Gruppe As String
			Get
				Return [Model].Gruppe
			End Get
			Set(ByVal value As String)
				' Trimming here means a Gruppe of only spaces, entered through this property,
				' arrives at Cmd_Confirm as empty and is rejected there.
				[Model].Gruppe = If(value, "").Trim()
				MyBase.OnPropertyChanged(GruppePropertyName)
			End Set
		End Property
		Public Const GruppePropertyName As String = "Gruppe"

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
		'''  wenn Prüfung ok
		''' </summary>
		Public Sub Cmd_Confirm()
			Try
				' Both Nothing and "" are rejected. The message is shown and DialogResult stays
				' unchanged.
				If String.IsNullOrEmpty([Model].Gruppe) Then
					DialogService.Instance.ShowMsg("Die Gruppe darf nicht leer sein.", "Hinweis", MsgButton.OK, MsgImage.Information)
					Exit Sub
				End If
				' The duplicate check runs only for a new group (Zaehler 0). An existing group
				' keeps its name without this check.
				If Me.[Model].Zaehler = 0 Then
					' Anlegen: Prüfen, ob es die Gruppen schon gibt
					Dim lis As List(Of WLGruppe) = Me.[Model].GetWLGruppenByLINQ(Function(wlg) String.Equals(wlg.Gruppe, [Model].Gruppe, StringComparison.InvariantCultureIgnoreCase) And wlg IsNot [Model])
					If lis.Count > 0 Then
						DialogService.Instance.ShowMsg("Die Gruppe " & [Model].Gruppe & " existiert bereits." & vbCrLf & "Bitte vergeben Sie einen anderen Gruppennamen.", "Hinweis", MsgButton.OK, MsgImage.Information)
						Exit Sub
					End If
				End If
				' This line is reached only after every check has passed, and it is the only place
				' the confirm path sets True.
				DialogResult = True
			Catch ex As Exception
				' An exception during validation is shown and DialogResult is left as it was.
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

		Public Sub New(pModel As WLGruppe)
			_Model = pModel
			AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
		End Sub

		''' <summary>
		''' Geänderte Daten übernehmen
		''' </summary>
		''' <returns>True=Datensatz wurde modifiziert, andernfalls False</returns>
		Public Function [Edit]() As Boolean

			Dim Result As Boolean = False
			Try

				' Zaehler 0 selects the create title, and any other value selects the edit title.
				Dim ti As String = If(Me.Model.Zaehler = 0, "Gruppe anlegen", "Gruppe bearbeiten")
				Result = DialogService.Instance.ShowDlg(Me, ti)

			Catch ex As Exception
				' On failure the error is shown and Edit returns False.
				DialogService.Instance.ShowErr(ex)
			End Try
			Return Result

		End Function
#End Region

	End Class

End Namespace
