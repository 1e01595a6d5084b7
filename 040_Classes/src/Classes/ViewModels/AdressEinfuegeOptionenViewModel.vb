' Holds the state of an options dialog. For phone and for fax, one flag chooses insertion and
' another says whether that option is visible. Every setter raises PropertyChanged, so bound
' controls update. CloseDlgCommand passes its Boolean parameter through Cmd_CloseDlg into
' DialogResult, which a view can watch.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports GalaSoft.MvvmLight.Messaging

Namespace Classes.ViewModels

Public Class AdressEinfuegeOptionenViewModel
    Inherits ViewModelBase


    Private _CloseDlgCommand As RelayCommand(Of Boolean)
    Public ReadOnly Property CloseDlgCommand As RelayCommand(Of Boolean)
        Get
            Return _CloseDlgCommand
        End Get
    End Property

    ''' <summary>
    ''' Nullable, so Nothing means no result has been chosen yet. It stays Nothing until the command
    ''' runs.
    ''' </summary>
    Private _DialogResult As [Boolean]?
    Public Property DialogResult As [Boolean]?
        Get
            Return _DialogResult
        End Get
        Set(value As [Boolean]?)
            _DialogResult = value
            ' The string must match the property name exactly, or bound views never see the
            ' change.
            RaisePropertyChanged("DialogResult")
        End Set
    End Property

    Private _InsertPhoneDataField As Boolean
    Public Property InsertPhoneDataField As Boolean
        Get
            Return _InsertPhoneDataField
        End Get
        Set(value As Boolean)
            _InsertPhoneDataField = value
            RaisePropertyChanged("InsertPhoneDataField")
        End Set
    End Property

    ''' <summary>
    ''' Visibility is independent of InsertPhoneDataField. Hiding the option leaves its value
    ''' unchanged.
    ''' </summary>
    Private _InsertPhoneDataFieldVisible As Boolean
    Public Property InsertPhoneDataFieldVisible As Boolean
        Get
            Return _InsertPhoneDataFieldVisible
        End Get
        Set(value As Boolean)
            _InsertPhoneDataFieldVisible = value
            RaisePropertyChanged("InsertPhoneDataFieldVisible")
        End Set
    End Property

    Private _InsertFaxDataField As Boolean
    Public Property InsertFaxDataField As Boolean
        Get
            Return _InsertFaxDataField
        End Get
        Set(value As Boolean)
            _InsertFaxDataField = value
            RaisePropertyChanged("InsertFaxDataField")
        End Set
    End Property

    Private _InsertFaxDataFieldVisible As Boolean
    Public Property InsertFaxDataFieldVisible As Boolean
        Get
            Return _InsertFaxDataFieldVisible
        End Get
        Set(value As Boolean)
            _InsertFaxDataFieldVisible = value
            RaisePropertyChanged("InsertFaxDataFieldVisible")
        End Set
    End Property

    Public Sub Cmd_CloseDlg(pbolDialogResult As Boolean)
        DialogResult = pbolDialogResult
    End Sub

    Public Sub New()
        ' No CanExecute delegate is given, so the command is always enabled. False is MvvmLight's
        ' keepTargetAlive argument, so the command holds this view model only weakly.
        _CloseDlgCommand = New RelayCommand(Of Boolean)(AddressOf Me.Cmd_CloseDlg, False)
    End Sub
End Class

End Namespace
