Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes


Namespace SuchMasken.ViewModels

	''' <summary>
	''' Aufbereiten der Suche
	''' </summary>
	Public Class PositionsSucheViewModel : Inherits PropertyChangedBase : Implements IFindListViewModel


#Region " Constants "

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const FindListVMPropertyName As String = "FindListVM"

		''' <summary>
		''' Name der Abhängigen Eigenschaft
		''' </summary>
		Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region


#Region " Fields "

		''' <summary>
		''' Handelt das Selection-Requested-Event des ViewModels des FindListUC's
		''' </summary>
		Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested
		
		''' <summary>
		''' Dient zum Abbrechen eines laufenden Ladevorgangs
		''' </summary>
		Private _CancellationTokenSource As CancellationTokenSource

		''' <summary>
		''' Die DataAccess für diese VM
		''' </summary>
		Private _DA As DataAccess

		''' <summary>
		''' Die VM die für den Such-UC verwendet wird.
		''' </summary>
		Private _FindListVM As FindListUserControlViewModel

		''' <summary>
		''' Die FieldInfos, beinhaltet die Name und Max-Length der Datenbank-Felder
		''' </summary>
		Private _PositionFieldInfos As PositionFieldInfos = Nothing

		''' <summary>
		''' Die Settings für diese VM
		''' </summary>
		Private _Settings As ISettings

		''' <summary>
		''' Eindeutiger Key um Einstellungen zuordnen zu können
		''' </summary>
		Private _StorageKey As String

#End Region


#Region " Properties "

		''' <summary>
		''' Gibt die DataAccess zurück.
		''' </summary>
		Public ReadOnly Property DA As DataAccess
			Get
				Return _DA
			End Get
		End Property

		''' <summary>
		''' Die VM die für den Such-UC verwendet wird.
		''' </summary>
		Public ReadOnly Property FindListVM() As FindListUserControlViewModel
			Get
				If IsNothing(_FindListVM) Then
					' Created once on first access, so the handlers below are attached exactly
					' once and SelectedItems, WindowTitle and the settings calls all delegate to
					' this same instance.
					_FindListVM = New FindListUserControlViewModel(Me.Settings, Me.StorageKey) With {
						.FieldInfos = PositionFieldInfos.FieldInfos,
						.SearchAsYouType = True
					}

					AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
					AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested

				End If

				Return _FindListVM
			End Get
		End Property


		''' <summary>
		''' Gibt die FieldInfos, also die Datanbank-Feld-Namen und Max-Length der Datenbankspalten zurück.
		''' In dieser instanziierung für Konzept Positions
		''' </summary>
		Public ReadOnly Property PositionFieldInfos As PositionFieldInfos
			Get
				If IsNothing(_PositionFieldInfos) Then
					_PositionFieldInfos = New PositionFieldInfos()
				End If
				Return _PositionFieldInfos
			End Get
		End Property

		''' <summary>
		''' Gibt die ausgewählten Einträge der Datagrid zurück.
		''' </summary>
		Public ReadOnly Property SelectedItems() As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
			Get
				Return Me.FindListVM.SelectedItems
			End Get
		End Property

		''' <summary>
		''' Gibt die Settings zurück.
		''' </summary>
		Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
			Get
				Return _Settings
			End Get
		End Property

		''' <summary>
		''' Gibt einen eindeutigen Key um Einstellungen zuordnen zu können zurück.
		''' </summary>
		Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
			Get
				Return _StorageKey
			End Get
		End Property

		''' <summary>
		''' Gibt den Titel des Windows zurück.
		''' </summary>
		Public ReadOnly Property WindowTitle() As String Implements IFindListViewModel.WindowTitle
			Get
				Return Me.FindListVM.WindowTitle
			End Get
		End Property

#End Region


#Region " Event Handler "

		''' <summary>
		''' Behandelt das PropertyChanged-Event.
		''' </summary>
		Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName

				' Only the title change is forwarded, so bindings on this view model's WindowTitle
				' refresh when the inner title changes.
				Case WindowTitlePropertyName
					Me.OnPropertyChanged(WindowTitlePropertyName)

			End Select
		End Sub

		''' <summary>
		''' Behandelt selection-requested-event
		''' </summary>
		Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As CancelEventArgs)
			' The same CancelEventArgs is passed on, so a Cancel set by a subscriber is visible to
			' the FindList view model that raised it; the sender becomes this view model.
			RaiseEvent SelectionRequested(Me, e)
		End Sub

		Sub New(ByVal pDA As DataAccess, pSettings As ISettings, pstrStorageKey As String)
			_DA = pDA
			_Settings = pSettings
			' A null or empty key stays empty; otherwise the suffix keeps this search's settings
			' apart, e.g. "Auftrag" becomes "Auftrag_PositionsSuche".
			_StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, pstrStorageKey & "_PositionsSuche")

		End Sub

#End Region


#Region " Public Methods "

		''' <summary>
		''' Löscht die geladenen Items.
		''' </summary>
		Public Sub ClearItems() Implements IFindListViewModel.ClearItems
			Me.FindListVM.ClearItems()
		End Sub

		''' <summary>
		''' Lädt die Items.
		''' </summary>
		Public Sub LoadItems(pstrPrjRepNr As String, pbolReparatur As Boolean, pintVariante As Integer)
			' Returns at once; the list is filled later on the UI thread.
			LoadItemsAsync(pstrPrjRepNr, pbolReparatur, pintVariante)
		End Sub

		''' <summary>
		''' Lädt die Daten anhand der übergebenen Parameter ans LoadItems.
		''' </summary>
		Private Sub LoadItemsAsync(pstrPrjNr As String, pbolReparatur As Boolean, pintVariante As Integer)
			' A single placeholder row is shown while loading; it stays in the list if the load
			' fails.
			Me.FindListVM.Items = New List(Of Position) From {New Position With {.Bezeichnung = "Lade Daten..."}}

			' An earlier load still running is cancelled so its result is dropped instead of
			' overwriting this one; each load keeps its own token in ct.
			If Not IsNothing(_CancellationTokenSource) Then _CancellationTokenSource.Cancel()
			_CancellationTokenSource = New CancellationTokenSource
			Dim ct = _CancellationTokenSource.Token
			' Captured on the calling thread, so LoadItems must be called from the UI thread for
			' Items to be assigned there.
			Dim uiDispatcher = Dispatcher.CurrentDispatcher
			Dim strMessage = ""


			Task.Factory.StartNew(
						Function()
							' pbolReparatur chooses the repository; pintVariante is only used for
							' projects.
							If pbolReparatur Then
								Dim rep As New ReparaturPositionRepository(Me.DA)
								Return rep.GetListByRepNr(pstrPrjNr, strMessage)
							Else
								Dim rep As New ProjektPositionRepository(Me.DA)
								Return rep.GetListByPrjNrVariante(pstrPrjNr, pintVariante, strMessage)
							End If

						End Function) _
					.ContinueWith(
					Sub(t)
						Try
							' Rethrowing lets the general handler below log query failures.
							If t.IsFaulted Then Throw t.Exception

							' Checked only after the query has finished; the query itself is not
							' interrupted, only its result is dropped, and the cancellation is
							' swallowed silently.
							ct.ThrowIfCancellationRequested()

							' A message from the repository is logged, but the returned list is
							' still displayed.
							If Not String.IsNullOrEmpty(strMessage) Then
								Logger.WriteEntry("Fehler beim Laden der Positionen" & vbNewLine & vbNewLine & strMessage, TraceEventType.Error, "")
							End If

							' Assigned through the dispatcher because this continuation may run on
							' a pool thread.
							uiDispatcher.BeginInvoke(Sub() Me.FindListVM.Items = t.Result)
						Catch ex As OperationCanceledException

						Catch ex As Exception
							' Failures are only logged; no dialog is shown.
							Logger.WriteEntry("Fehler beim Laden der Positionen" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
						End Try
					End Sub)
		End Sub

		''' <summary>
		''' Lädt die Einstellungen
		''' </summary>
		Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
			Me.FindListVM.LoadSettings()
		End Sub

		''' <summary>
		''' Speichert die Einstellungen
		''' </summary>
		Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
			Me.FindListVM.SaveSettings()
		End Sub

#End Region


	End Class


End Namespace
