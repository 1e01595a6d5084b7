' Wraps a DokumentSucheViewModel as a find-list view model and adds a document preview area on the
' right. The inner search model is created lazily from the DA, settings and storage key given to
' the constructor. Selection, settings, clearing and the window title are all handed through to
' it, and its WindowTitle and SelectionRequested events are raised again from this class.
' RightAreaExpanded switches the preview on and off. While the preview is open, a change of the
' selected item resets the preview text.
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.UserControls

Namespace SuchMasken.ViewModels
    Public Class DokumentSucheErweitertViewModel
        Inherits PropertyChangedBase
        Implements FindListUserControl.IFindListViewModel

#Region " Constants "

        Public Const DokumentSucheVMPropertyName As String = "DokumentSucheVM"
        Public Const DokumentVorschauPlatzhalterVMPropertyName As String = "DokumentVorschauPlatzhalterVM"
        Public Const DokumentVorschauVMPropertyName As String = "DokumentVorschauVM"
        Public Const RightAreaExpandedPropertyName As String = "RightAreaExpanded"
        Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region

#Region " Events "

        ''' <summary>
        ''' Re-raised by Evt_DokumentSucheVM_SelectionRequested with the inner model's
        ''' CancelEventArgs.
        ''' </summary>
        Public Event SelectionRequested As EventHandler(Of ComponentModel.CancelEventArgs) Implements FindListUserControl.IFindListViewModel.SelectionRequested

#End Region

#Region " Felder "

        Private _DA As DataAccess
        Private _DokumentSucheVM As DokumentSucheViewModel
        Private _DokumentVorschauPlatzhalterVM As PlatzhalterViewModel
        Private _DokumentVorschauVM As TextViewModel
        Private _RightAreaExpanded As Boolean = False
        Private _Settings As ISettings
        Private _StorageKey As String

#End Region

#Region " Properties "

        Public ReadOnly Property DA() As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public ReadOnly Property DokumentSucheVM() As DokumentSucheViewModel
            Get
                ' The handlers below are attached only here, so each one is attached once for the
                ' single inner instance. The constructor has already set DA, Settings and
                ' StorageKey before any property can reach this point.
                If IsNothing(_DokumentSucheVM) Then
                    _DokumentSucheVM = New DokumentSucheViewModel(DA, Settings, StorageKey)

                    AddHandler _DokumentSucheVM.PropertyChanged, AddressOf Evt_DokumentSucheVM_PropertyChanged
                    AddHandler _DokumentSucheVM.SelectionRequested, AddressOf Evt_DokumentSucheVM_SelectionRequested

                    AddHandler _DokumentSucheVM.FindListVM.PropertyChanged, AddressOf Evt_DokumentSucheVM_FindListVM_PropertyChanged
                End If
                Return _DokumentSucheVM
            End Get
        End Property

        Public ReadOnly Property DokumentVorschauPlatzhalterVM() As PlatzhalterViewModel
            Get
                If IsNothing(_DokumentVorschauPlatzhalterVM) Then
                    _DokumentVorschauPlatzhalterVM = New PlatzhalterViewModel() With {.Height = 49}
                End If
                Return _DokumentVorschauPlatzhalterVM
            End Get
        End Property

        Public ReadOnly Property DokumentVorschauVM() As TextViewModel
            Get
                If IsNothing(_DokumentVorschauVM) Then
                    _DokumentVorschauVM = New TextViewModel()
                End If
                Return _DokumentVorschauVM
            End Get
        End Property

        Public Property RightAreaExpanded() As Boolean
            Get
                Return _RightAreaExpanded
            End Get
            Set(value As Boolean)
                ' Assigning the current value does nothing and raises no notification.
                If value <> _RightAreaExpanded Then
                    _RightAreaExpanded = value

                    If _RightAreaExpanded Then
                        ' Clearing and then restoring the same item turns the restore into a real
                        ' change of SelectedItem. Code that reacts to SelectedItem changes, such
                        ' as Evt_DokumentSucheVM_FindListVM_PropertyChanged, then runs again for
                        ' the item that was already selected.
                        Dim selectedItem As Object = DokumentSucheVM.FindListVM.SelectedItem

                        DokumentSucheVM.FindListVM.SelectedItem = Nothing
                        DokumentSucheVM.FindListVM.SelectedItem = selectedItem
                    Else
                        ' Collapsing the area clears the preview, so stale text is not shown when
                        ' it opens again.
                        DokumentVorschauVM.Text = String.Empty

                    End If

                    OnPropertyChanged(RightAreaExpandedPropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedItems() As ObservableCollection(Of Object) Implements FindListUserControl.IFindListViewModel.SelectedItems
            Get
                Return DokumentSucheVM.SelectedItems
            End Get
        End Property

        Public ReadOnly Property Settings() As ISettings Implements FindListUserControl.IFindListViewModel.Settings
            Get
                Return _Settings
            End Get
        End Property

        Public ReadOnly Property StorageKey() As String Implements FindListUserControl.IFindListViewModel.StorageKey
            Get
                Return _StorageKey
            End Get
        End Property

        Public ReadOnly Property WindowTitle() As String Implements FindListUserControl.IFindListViewModel.WindowTitle
            Get
                Return DokumentSucheVM.WindowTitle
            End Get
        End Property

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Handles change notifications from the inner find list. Only SelectedItem is acted on,
        ''' and only while the right area is expanded. Exceptions are shown through the dialog
        ''' service instead of reaching the code that raised the notification.
        ''' </summary>
        Private Sub Evt_DokumentSucheVM_FindListVM_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Try
                Select Case e.PropertyName
                    Case "SelectedItem"
                        If RightAreaExpanded Then
                            If IsNothing(TryCast(DokumentSucheVM.FindListVM.SelectedItem, Classes.Dokument)) Then
                                DokumentVorschauVM.Text = String.Empty
                            Else
                                DokumentVorschauVM.Text = String.Empty
                            End If
                        End If

                End Select
            Catch ex As Exception
                DirectCast(Classes.DialogService.Instance, IDialogServiceBase).ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Compares against this class's own "WindowTitle" constant, so the inner model must raise
        ''' that exact name. The re-raised notification makes bindings read WindowTitle again, which
        ''' in turn reads the inner model's value.
        ''' </summary>
        Private Sub Evt_DokumentSucheVM_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case WindowTitlePropertyName
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select
        End Sub

        Private Sub Evt_DokumentSucheVM_SelectionRequested(sender As Object, e As ComponentModel.CancelEventArgs)
            ' The same CancelEventArgs instance is passed on, so a Cancel set by this class's
            ' subscribers is visible to the inner model after the event returns.
            RaiseEvent SelectionRequested(Me, e)
        End Sub

#End Region

#Region " Konstruktor "

        Public Sub New(pDA As DataAccess,
                       pSettings As ISettings,
                       pstrStorageKey As String)
            MyBase.New()

            _DA = pDA
            _Settings = pSettings
            ' A non-empty key gets a suffix, for example "Main" becomes
            ' "Main_DokumentSucheErweitert". An empty or Nothing key becomes String.Empty. The
            ' result is the key given to the inner search model.
            _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_DokumentSucheErweitert", String.Empty)
        End Sub

#End Region

#Region " Methoden "

        ''' <summary>
        ''' ClearItems, LoadSettings and SaveSettings only delegate, and each of them creates the
        ''' inner model if it does not exist yet.
        ''' </summary>
        Public Sub ClearItems() Implements FindListUserControl.IFindListViewModel.ClearItems
            DokumentSucheVM.ClearItems()
        End Sub

        Public Sub LoadSettings() Implements FindListUserControl.IFindListViewModel.LoadSettings
            DokumentSucheVM.LoadSettings()
        End Sub

        Public Sub SaveSettings() Implements FindListUserControl.IFindListViewModel.SaveSettings
            DokumentSucheVM.SaveSettings()
        End Sub

#End Region

    End Class
End Namespace
