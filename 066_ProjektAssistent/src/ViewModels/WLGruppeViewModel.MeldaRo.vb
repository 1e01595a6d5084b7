' Lets the user browse a tree of WLGruppe objects and add or remove child groups. The current
' group is held as Model, and relay commands move to the root, to the parent or to a chosen child.
' Enabled flags and tooltips are worked out from whether the current group is the root, meaning
' its Gruppe is empty. Navigation, insert and delete each first send a message on the MVVM Light
' default messenger under the shared ViewModelId token, and change state only if no recipient sets
' Cancel. A PropertyChanged handler is moved from the old model to the new one on each navigation
' so that changes to Gruppe refresh the derived properties.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common.Classes
Imports Common.Interfaces
Imports MeldaRo.Entities

Namespace ViewModels
Public Class WLGruppeViewModel
    Inherits PropertyChangedBase


    ''' <summary>
    ''' Shared, so every instance of this class sends its messages under the same token, created
    ''' once per process. Only recipients registered with this token receive them.
    ''' </summary>
    Public Shared ReadOnly ViewModelId As String = Guid.NewGuid.ToString.ToUpper


#Region "Fields"

    Public Const ModelPropertyName As String = "Model"
    Private _Model As WLGruppe

    Public Const DeleteCommandEnabledPropertyName As String = "DeleteCommandEnabled"
    Private _DeleteCommand As New RelayCommand(AddressOf Cmd_Delete)

    Public Const HomeCommandEnabledPropertyName As String = "HomeCommandEnabled"
    Private _HomeCommand As New RelayCommand(AddressOf Cmd_Home)

    Public Const InsertCommandEnabledPropertyName As String = "InsertCommandEnabled"
    Private _InsertCommand As New RelayCommand(AddressOf Cmd_Insert)

    Public Const IsRootPropertyName As String = "IsRoot"

    Public Const IsAdditionalHeadlineVisiblePropertyName As String = "IsAdditionalHeadlineVisible"
    Private _Konfig As Classes.Konfig


    Public Const NavigateUpCommandEnabledPropertyName As String = "NavigateUpCommandEnabled"
    Private _NavigateUpCommand As New RelayCommand(AddressOf Cmd_NavigateUp)

    Public Const NavigateUpTooltipPropertyName As String = "NavigateUpTooltip"

    Private _NavigateToCommand As New RelayCommand(Of WLGruppe)(AddressOf Cmd_NavigateTo)

    Public Const SelectedUnterWLGruppePropertyName As String = "SelectedUnterWLGruppe"
    Private _SelectedUnterWLGruppe As WLGruppe

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' The private setter means only the constructor and NavigateTo replace the current group.
    ''' </summary>
    Public Property Model As WLGruppe
        Get
            Return _Model
        End Get
        Private Set(value As WLGruppe)
            _Model = value
            OnPropertyChanged("")
        End Set
    End Property

    Public ReadOnly Property DeleteCommandEnabled As Boolean
        Get
            ' Cmd_Delete reads SelectedUnterWLGruppe without a null check, so the view depends on
            ' this flag to block deletion when no child is selected.
            Return Not IsNothing(SelectedUnterWLGruppe)
        End Get
    End Property

    ''' <summary>
    ''' The RelayCommands are built without a canExecute delegate, so enabling in the view comes
    ''' from the separate *Enabled properties.
    ''' </summary>
    Public ReadOnly Property DeleteCommand As RelayCommand
        Get
            Return _DeleteCommand
        End Get
    End Property

    Public ReadOnly Property DeleteTooltip As String
        Get
            Return "Gruppe löschen"
        End Get
    End Property

    Public ReadOnly Property HomeCommandEnabled As Boolean
        Get
            Return Not IsRoot
        End Get
    End Property

    Public ReadOnly Property HomeCommand As RelayCommand
        Get
            Return _HomeCommand
        End Get
    End Property

    Public ReadOnly Property HomeTooltip As String
        Get
            Return "Zurück zum Start"
        End Get
    End Property

    Public ReadOnly Property InsertCommandEnabled As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property InsertCommand As RelayCommand
        Get
            Return _InsertCommand
        End Get
    End Property

    Public ReadOnly Property InsertTooltip As String
        Get
            Return "neue Gruppe einfügen"
        End Get
    End Property

    Public ReadOnly Property IsRoot As Boolean
        Get
            ' Throws if _Model is Nothing, so IsRoot and every flag built on it needs a model to
            ' be set.
            Return String.IsNullOrEmpty(_Model.Gruppe)
        End Get
    End Property

    Public ReadOnly Property IsAdditionalHeadlineVisible As Boolean
        Get
            ' And does not short-circuit, so Konfig is read even at the root. With a non-root
            ' group and a heading size of 12 the extra headline shows, and at 14 it is hidden.
            ' CInt rounds first, so 13.6 counts as 14.
            Return Not IsRoot And CInt(Konfig.SchriftgroesseUeberschriftPt) < 14
        End Get
    End Property

    Private ReadOnly Property Konfig As Classes.Konfig
        Get
            Return _Konfig
        End Get
    End Property

    Public ReadOnly Property NavigateUpCommandEnabled As Boolean
        Get
            Return Not IsRoot
        End Get
    End Property

    Public ReadOnly Property NavigateUpCommand As RelayCommand
        Get
            Return _NavigateUpCommand
        End Get
    End Property

    Public ReadOnly Property NavigateUpTooltip As String
        Get
            Dim result As String = "Zurück zur vorherigen Gruppe"

            ' Example: at root the default text stays. For a child whose parent is the root it
            ' reads "Zurück zum Start". Deeper down it names the parent's Bezeichnung.
            If Not String.IsNullOrEmpty(Model.Gruppe) Then
                If String.IsNullOrEmpty(Model.HauptWLGruppe.Gruppe) Then
                    result = "Zurück zum Start"
                Else
                    result = "Zurück zur Gruppe " & Model.HauptWLGruppe.Bezeichnung
                End If
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property NavigateToCommand As RelayCommand(Of WLGruppe)
        Get
            Return _NavigateToCommand
        End Get
    End Property

    Public Property SelectedUnterWLGruppe As WLGruppe
        Get
            Return _SelectedUnterWLGruppe
        End Get
        Set(value As WLGruppe)
            ' DeleteCommandEnabled depends on the selection, so it must be raised here alongside
            ' the selection itself.
            _SelectedUnterWLGruppe = value
            OnPropertyChanged(SelectedUnterWLGruppePropertyName)
            OnPropertyChanged(DeleteCommandEnabledPropertyName)
        End Set
    End Property

#End Region 'Properties

#Region "Methods"

    Public Sub Cmd_Delete()
        Try
            ' The prompt shows the group key, with the Bezeichnung appended in parentheses only
            ' when it is not empty.
            Dim Message As String = "Möchten Sie folgende Gruppe aus der Datenbank löschen?" & vbNewLine &
                SelectedUnterWLGruppe.Gruppe
            If Not String.IsNullOrEmpty(SelectedUnterWLGruppe.Bezeichnung) Then
                Message &= " (" & SelectedUnterWLGruppe.Bezeichnung & ")"
            End If

            ' Defaults to No, so a dialog dismissed by Enter does not delete.
            Dim Result As MsgResult = Classes.DialogService.Instance.ShowMsg(Message, "Gruppe löschen", MsgButton.YesNo, MsgImage.Question, MsgResult.No)
            If Result = MsgResult.Yes Then
                Dim DelMsg As New Messages.DeleteMessage(Me, SelectedUnterWLGruppe)
                Messaging.Messenger.Default.Send(DelMsg, ViewModelId)
                ' A recipient can veto the delete by setting Cancel. The child is then removed
                ' from the in-memory list only when nobody objected.
                If Not DelMsg.Cancel Then
                    Model.UnterWLGruppen.Remove(SelectedUnterWLGruppe)

                    ' Asks listeners to reload the Model, since the child collection changed.
                    RefreshView()
                End If
            End If
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub Cmd_Home()
        Try
            If IsRoot Then
                Exit Sub
            End If

            Dim navWLGruppe As WLGruppe = Model
            ' Walks up the HauptWLGruppe chain until it reaches a group with an empty Gruppe. A
            ' broken chain raises a null reference, which the Catch shows as an error.
            While Not String.IsNullOrEmpty(navWLGruppe.Gruppe)
                navWLGruppe = navWLGruppe.HauptWLGruppe
            End While

            NavigateTo(navWLGruppe)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub Cmd_Insert()
        Try
            Dim data As New WLGruppeEditViewModel(New WLGruppe)
            ' The new group gets both its parent key and its parent object before editing, so the
            ' editor sees where it will live.
            data.Model.Hauptgruppe = Me.Model.Gruppe
            data.Model.HauptWLGruppe = Me.Model
            ' Edit returning False means the user cancelled, and nothing is sent or added.
            If Not data.Edit Then
                Exit Sub
            End If

            ' As with delete, a recipient may cancel the insert before the child is added locally.
            Dim insMsg As New Messages.InsertMessage(Me, data.Model)
            Messaging.Messenger.Default.Send(insMsg, ViewModelId)
            If Not insMsg.Cancel Then
                Model.UnterWLGruppen.Add(data.Model)

                RefreshView()
            End If
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub Cmd_NavigateTo(pWLGruppe As WLGruppe)
        Try
            ' A Nothing target, for example from an empty selection, is ignored.
            If IsNothing(pWLGruppe) Then
                Exit Sub
            End If

            NavigateTo(pWLGruppe)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub Cmd_NavigateUp()
        Try
            If IsRoot Then
                Exit Sub
            End If

            ' IsRoot has already ruled out the root, so HauptWLGruppe is expected to be set here.
            NavigateTo(_Model.HauptWLGruppe)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a change of Gruppe can switch between root and non-root, so it re-raises every property
    ''' derived from IsRoot.
    ''' </summary>
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "Gruppe"
                OnPropertyChanged(IsRootPropertyName)
                OnPropertyChanged(NavigateUpTooltipPropertyName)
                OnPropertyChanged(NavigateUpCommandEnabledPropertyName)
                OnPropertyChanged(HomeCommandEnabledPropertyName)
                OnPropertyChanged(IsAdditionalHeadlineVisiblePropertyName)
        End Select
    End Sub

    Public Sub New(pWLGruppe As WLGruppe, pKonfig As Classes.Konfig)
        Try
            ' Goes through the setter, which raises change notifications before _Konfig is
            ' assigned.
            Me.Model = pWLGruppe

            _Konfig = pKonfig

            ' Must be attached to the initial model too, because NavigateTo removes it from
            ' whatever Model is current.
            AddHandler Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub NavigateTo(pWLGruppe As WLGruppe)
        Dim old As List(Of WLGruppe)
        Dim [new] As List(Of WLGruppe)
        Dim SelChangMsg As SelectionChangingMessage(Of WLGruppe)
        Try
            old = New List(Of WLGruppe) From {
               Me.Model
            }
            [new] = New List(Of WLGruppe) From {
               pWLGruppe
            }
            ' Old and new selections are wrapped as one-item lists, which lets recipients inspect
            ' or cancel the move.
            SelChangMsg = New SelectionChangingMessage(Of WLGruppe)(Me, old, [new])
            Messaging.Messenger.Default.Send(SelChangMsg, ViewModelId)
            If Not SelChangMsg.Cancel Then
                ' Detach before swapping so edits to the previous group no longer fire this view
                ' model's notifications. Reattach to the new one afterwards.
                RemoveHandler Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
                Model = pWLGruppe
                AddHandler Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
            End If

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub RefreshView()
        Try
            ' Carries the Model property name so recipients know which part of the view to reload.
            Dim RefreshMsg As New Messages.RefreshMessage(Me, ModelPropertyName)
            Messaging.Messenger.Default.Send(RefreshMsg, ViewModelId)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region 'Methods

End Class
End Namespace
